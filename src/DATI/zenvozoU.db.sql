-- Sample data for the program's DATI folder (not the full national tables): a few user materials.
CREATE TABLE materiali(ID INT DEFAULT 0, nr INT DEFAULT 0, cat VARCHAR(3), descr VARCHAR(255), spess DOUBLE DEFAULT 0, rho DOUBLE DEFAULT 0, lambda DOUBLE DEFAULT 0, c DOUBLE DEFAULT 0, mu DOUBLE DEFAULT 0, bUte TINYINT DEFAULT 0, azienda VARCHAR(255), lambdaD DOUBLE DEFAULT 0, tipo INTEGER DEFAULT 0, Tprog DOUBLE DEFAULT 0, fT DOUBLE DEFAULT 0, W100 DOUBLE DEFAULT 0, URrif DOUBLE DEFAULT 0, Wrif DOUBLE DEFAULT 0, fw DOUBLE DEFAULT 0, URprog DOUBLE DEFAULT 0, rigDin DOUBLE DEFAULT 0, bDina TINYINT DEFAULT 0);
INSERT INTO materiali VALUES
(1,0,'INT','Intonaco termico premiscelato',0.03,350,0.09,1000,8,1,NULL,0.09,0,0,0,0,0,0,0,0,0,1),
(2,0,'INT','Rasatura minerale',0.005,1500,0.7,1000,20,1,'UTE',0.7,0,0,0,0,0,0,0,0,0,0),
(3,0,'MUR','Blocco in laterizio porizzato, 38 cm',0.38,750,0.17,1000,10,1,NULL,0.17,0,0,0,0,0,0,0,0,0,1),
(4,0,'ISO','Pannello in polistirene con grafite',0.1,18,0.031,1450,50,1,'UTE',0.031,0,0,0,0,0,0,0,0,0,1),
(5,0,'ISO','Pannello in fibra di legno',0.06,140,0.04,2100,5,1,NULL,0.04,0,0,0,0,0,0,0,0,0,0),
(6,0,'CLS','Calcestruzzo alleggerito con argilla espansa',0.08,1200,0.38,1000,10,1,'UTE',0.38,0,0,0,0,0,0,0,0,0,0),
(7,0,'RES','Materassino anticalpestio in gomma',0.008,700,0.15,1400,1000,1,'UTE',0.15,0,0,0,0,0,0,0,0,12,1);
