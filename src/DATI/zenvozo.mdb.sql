-- Sample data for the program's DATI folder (not the full national tables): legend, material categories, materials, walls, Fw.
CREATE TABLE legenda(ID INTEGER, Simbolo TEXT, Font TEXT, Pedice TEXT, "Unità di misura" TEXT);
INSERT INTO legenda VALUES
(13,'s','Arial','','m'),
(14,'ρ','Arial','','kg/m³'),
(15,'λ','Arial','','W/mK'),
(16,'c','Arial','','J/kgK'),
(17,'μ','Arial','','-'),
(18,'M','Arial','s','kg/m²'),
(19,'R','Arial','','m²K/W'),
(20,'s','Arial','d','m'),
(21,'a','Arial','','10⁻⁶ m²/s');
CREATE TABLE catMat(cat TEXT, descr TEXT);
INSERT INTO catMat VALUES
('INT','Intonaci'),('MUR','Murature'),('CLS','Calcestruzzi'),('ISO','Isolanti'),
('INA','Intercapedini d''aria'),('LEG','Legno'),('SOL','Solai'),('RES','Materiali resilienti'),
('TRN','Terreni'),('MET','Metalli'),('VET','Vetri'),('IMP','Impermeabilizzanti');
CREATE TABLE materiali(ID INTEGER, cat TEXT, descr TEXT, spess DOUBLE, rho DOUBLE, lambda DOUBLE, C DOUBLE, mu DOUBLE, massaSup DOUBLE, res DOUBLE, norma TEXT);
INSERT INTO materiali VALUES
(1,'INT','Intonaco di calce e gesso',0.015,1400,0.7,1000,10,21,0.02143,'UNI10351'),
(2,'INT','Intonaco di calce e cemento',0.02,1800,0.9,1000,20,36,0.02222,'UNI10351'),
(3,'INT','Intonaco di gesso',0.01,1200,0.35,1000,10,12,0.02857,'UNI10351'),
(4,'MUR','Mattoni pieni, spessore 25 cm',0.25,1800,0.72,840,7,450,0.34722,'UNI10351'),
(5,'MUR','Blocchi forati di laterizio, spessore 30 cm',0.3,800,0.3,840,7,240,1,'UNI10351'),
(6,'MUR','Blocchi di calcestruzzo alleggerito, spessore 25 cm',0.25,1000,0.4,1000,5,250,0.625,'UNI10351'),
(7,'MUR','Muratura in pietra, spessore 50 cm',0.5,2200,1.7,1000,50,1100,0.29412,'UNI10351'),
(8,'CLS','Calcestruzzo ordinario',0.2,2200,1.48,880,70,440,0.13514,'UNI10351'),
(9,'CLS','Calcestruzzo armato',0.2,2400,2.3,1000,80,480,0.08696,'UNI10351'),
(10,'CLS','Massetto di sabbia e cemento',0.05,2000,1.4,1000,70,100,0.03571,'UNI10351'),
(11,'ISO','Polistirene espanso sinterizzato (EPS)',0.06,25,0.036,1450,60,1.5,1.66667,'UNI10351'),
(12,'ISO','Polistirene estruso (XPS)',0.05,35,0.034,1450,150,1.75,1.47059,'UNI10351'),
(13,'ISO','Lana di roccia, pannello',0.06,100,0.038,1030,1,6,1.57895,'UNI10351'),
(14,'ISO','Fibra di legno, pannello',0.08,160,0.045,2100,5,12.8,1.77778,'UNI10351'),
(15,'INA','Intercapedine d''aria, 2 cm',0.02,1.2,0.13,1008,1,0.02,0.15385,'UNI10351'),
(16,'INA','Intercapedine d''aria, 5 cm',0.05,1.2,0.28,1008,1,0.06,0.17857,'UNI10351'),
(17,'LEG','Abete',0.03,450,0.12,2700,40,13.5,0.25,'UNI10351'),
(18,'LEG','Rovere',0.02,700,0.18,2400,50,14,0.11111,'UNI10351'),
(19,'LEG','Pannello OSB',0.015,650,0.13,1700,50,9.75,0.11538,'UNI10351'),
(20,'SOL','Solaio in laterocemento 16+4',0.2,1400,0.67,840,9,280,0.29851,'UNI10351'),
(21,'SOL','Solaio in laterocemento 20+4',0.24,1250,0.69,840,9,300,0.34783,'UNI10351'),
(22,'SOL','Solaio a lastra in calcestruzzo alleggerito',0.2,1500,0.8,900,10,300,0.25,'UNI10351'),
(23,'RES','Feltro in fibra di poliestere',0.008,120,0.037,1200,3,0.96,0.21622,'UNI10351'),
(24,'RES','Sughero agglomerato',0.006,200,0.045,1900,15,1.2,0.13333,'UNI10351'),
(25,'RES','Polietilene espanso reticolato',0.005,30,0.035,1800,5000,0.15,0.14286,'UNI10351'),
(26,'TRN','Argilla o limo',1,1500,1.5,1600,50,1500,0.66667,'UNI10351'),
(27,'TRN','Sabbia e ghiaia',1,1800,2,1000,50,1800,0.5,'UNI10351'),
(28,'MET','Acciaio',0.002,7800,50,450,1000000,15.6,0.00004,'UNI10351'),
(29,'MET','Alluminio',0.002,2700,160,880,1000000,5.4,0.00001,'UNI10351'),
(30,'VET','Vetro sodico-calcico',0.004,2500,1,750,1000000,10,0.004,'UNI10351'),
(31,'IMP','Membrana bituminosa',0.004,1100,0.23,1000,50000,4.4,0.01739,'UNI10351'),
(32,'IMP','Guaina in PVC',0.002,1390,0.17,900,50000,2.78,0.01176,'UNI10351');
CREATE TABLE pareti11552(IDpar INTEGER, descr TEXT, spess DOUBLE, massaSup DOUBLE, U DOUBLE, orient INTEGER);
INSERT INTO pareti11552 VALUES
(1,'Muratura in mattoni pieni intonacata, 28 cm',0.28,496,1.76,1),
(2,'Muratura a cassa vuota in laterizio forato, 30 cm',0.3,235,1.1,1),
(3,'Parete in blocchi di calcestruzzo, 25 cm',0.28,320,1.58,1),
(4,'Copertura piana in laterocemento',0.26,330,1.65,0),
(5,'Copertura a falde in legno con tegole',0.15,95,2.05,0),
(6,'Pavimento su terreno in calcestruzzo',0.3,560,1.95,-1),
(7,'Solaio su cantina in laterocemento',0.28,340,1.48,-1);
CREATE TABLE Fw(ID INTEGER, vetri INTEGER, mese INTEGER, o0 DOUBLE, o1 DOUBLE, o2 DOUBLE, o3 DOUBLE, o4 DOUBLE, o5 DOUBLE, o6 DOUBLE, o7 DOUBLE, o8 DOUBLE);
INSERT INTO Fw VALUES
(1,1,1,0.87,0.97,0.96,0.93,0.85,0.91,0.85,0.93,0.96),(2,1,2,0.9,0.95,0.96,0.94,0.87,0.91,0.87,0.94,0.96),
(3,1,3,0.92,0.92,0.95,0.95,0.9,0.91,0.9,0.95,0.95),(4,1,4,0.93,0.89,0.93,0.95,0.92,0.86,0.92,0.95,0.93),
(5,1,5,0.94,0.86,0.92,0.95,0.93,0.87,0.93,0.95,0.92),(6,1,6,0.94,0.85,0.91,0.95,0.93,0.87,0.93,0.95,0.91),
(7,1,7,0.94,0.85,0.91,0.95,0.93,0.87,0.93,0.95,0.91),(8,1,8,0.93,0.88,0.93,0.95,0.93,0.86,0.93,0.95,0.93),
(9,1,9,0.92,0.9,0.94,0.95,0.91,0.9,0.91,0.95,0.94),(10,1,10,0.91,0.94,0.95,0.94,0.89,0.91,0.89,0.94,0.95),
(11,1,11,0.88,0.96,0.96,0.93,0.86,0.91,0.86,0.93,0.96),(12,1,12,0.86,0.97,0.96,0.92,0.85,0.91,0.85,0.92,0.96),
(13,2,1,0.83,0.96,0.95,0.91,0.81,0.88,0.81,0.91,0.95),(14,2,2,0.87,0.94,0.94,0.92,0.84,0.88,0.84,0.92,0.94),
(15,2,3,0.89,0.89,0.93,0.93,0.87,0.88,0.87,0.93,0.93),(16,2,4,0.91,0.86,0.91,0.93,0.89,0.83,0.89,0.93,0.91),
(17,2,5,0.92,0.82,0.89,0.93,0.91,0.83,0.91,0.93,0.89),(18,2,6,0.92,0.81,0.88,0.93,0.91,0.84,0.91,0.93,0.88),
(19,2,7,0.92,0.81,0.88,0.93,0.91,0.83,0.91,0.93,0.88),(20,2,8,0.91,0.84,0.9,0.93,0.9,0.82,0.9,0.93,0.9),
(21,2,9,0.9,0.88,0.93,0.93,0.88,0.87,0.88,0.93,0.93),(22,2,10,0.88,0.92,0.94,0.93,0.85,0.88,0.85,0.93,0.94),
(23,2,11,0.85,0.95,0.95,0.91,0.82,0.88,0.82,0.91,0.95),(24,2,12,0.82,0.96,0.95,0.9,0.81,0.88,0.81,0.9,0.95),
(25,3,1,0.8,0.95,0.93,0.89,0.77,0.85,0.77,0.89,0.93),(26,3,2,0.84,0.92,0.93,0.9,0.8,0.85,0.8,0.9,0.93),
(27,3,3,0.87,0.87,0.92,0.91,0.84,0.85,0.84,0.91,0.92),(28,3,4,0.89,0.82,0.89,0.92,0.87,0.79,0.87,0.92,0.89),
(29,3,5,0.9,0.78,0.87,0.91,0.89,0.79,0.89,0.91,0.87),(30,3,6,0.9,0.76,0.85,0.91,0.89,0.8,0.89,0.91,0.85),
(31,3,7,0.9,0.77,0.86,0.91,0.89,0.8,0.89,0.91,0.86),(32,3,8,0.89,0.8,0.88,0.92,0.88,0.78,0.88,0.92,0.88),
(33,3,9,0.88,0.85,0.91,0.92,0.86,0.84,0.86,0.92,0.91),(34,3,10,0.85,0.9,0.93,0.91,0.82,0.85,0.82,0.91,0.93),
(35,3,11,0.81,0.94,0.93,0.9,0.78,0.85,0.78,0.9,0.93),(36,3,12,0.78,0.96,0.93,0.88,0.77,0.85,0.77,0.88,0.93);
