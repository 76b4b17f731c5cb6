-- Sample data for the program's DATI folder (not the full national tables): a few user materials and a thermal bridge catalogue.
CREATE TABLE materiali(ID INT DEFAULT 0, nr INT DEFAULT 0, cat VARCHAR(3), descr VARCHAR(255), spess DOUBLE DEFAULT 0, rho DOUBLE DEFAULT 0, lambda DOUBLE DEFAULT 0, c DOUBLE DEFAULT 0, mu DOUBLE DEFAULT 0, bUte TINYINT DEFAULT 0, azienda VARCHAR(255), lambdaD DOUBLE DEFAULT 0, tipo INTEGER DEFAULT 0, Tprog DOUBLE DEFAULT 0, fT DOUBLE DEFAULT 0, W100 DOUBLE DEFAULT 0, URrif DOUBLE DEFAULT 0, Wrif DOUBLE DEFAULT 0, fw DOUBLE DEFAULT 0, URprog DOUBLE DEFAULT 0, rigDin DOUBLE DEFAULT 0, bDina TINYINT DEFAULT 0);
INSERT INTO materiali VALUES
(1,0,'INT','Intonaco termico premiscelato',0.03,350,0.09,1000,8,1,NULL,0.09,0,0,0,0,0,0,0,0,0,1),
(2,0,'INT','Rasatura minerale',0.005,1500,0.7,1000,20,1,'UTE',0.7,0,0,0,0,0,0,0,0,0,0),
(3,0,'MUR','Blocco in laterizio porizzato, 38 cm',0.38,750,0.17,1000,10,1,NULL,0.17,0,0,0,0,0,0,0,0,0,1),
(4,0,'ISO','Pannello in polistirene con grafite',0.1,18,0.031,1450,50,1,'UTE',0.031,0,0,0,0,0,0,0,0,0,1),
(5,0,'ISO','Pannello in fibra di legno',0.06,140,0.04,2100,5,1,NULL,0.04,0,0,0,0,0,0,0,0,0,0),
(6,0,'CLS','Calcestruzzo alleggerito con argilla espansa',0.08,1200,0.38,1000,10,1,'UTE',0.38,0,0,0,0,0,0,0,0,0,0),
(7,0,'RES','Materassino anticalpestio in gomma',0.008,700,0.15,1400,1000,1,'UTE',0.15,0,0,0,0,0,0,0,0,12,1);
-- Thermal bridge catalogue (sample rows, one or two per category): Psi by inside (PsiInt) and outside (PsiEst) dimensions.
-- ClsGiunto writes the columns up to B with psi; the trigger gives a row saved so the listed PsiInt and PsiEst.
CREATE TABLE ponti(ID INTEGER DEFAULT 0, descr TEXT, tipo BYTE DEFAULT 0, cat TEXT, psi DOUBLE DEFAULT 0, lungh DOUBLE DEFAULT 0, bMiglio BYTE DEFAULT 0, R BYTE DEFAULT 0, G BYTE DEFAULT 0, B BYTE DEFAULT 0, PsiInt DOUBLE, PsiEst DOUBLE);
CREATE TRIGGER pontiPsi AFTER INSERT ON ponti WHEN NEW.PsiInt IS NULL OR NEW.PsiEst IS NULL BEGIN UPDATE ponti SET PsiInt=COALESCE(PsiInt, psi), PsiEst=COALESCE(PsiEst, psi) WHERE rowid=NEW.rowid; END;
INSERT INTO ponti (ID, descr, tipo, cat, psi, PsiInt, PsiEst) VALUES
(1,'Nodo a croce parete-solaio, isolamento esterno',0,'A',0,0.05,0),
(2,'Nodo a croce parete-solaio, isolamento interno',0,'Ab',0.95,0.95,0.95),
(3,'Balcone a sbalzo, isolamento esterno',0,'B',0.95,0.95,0.95),
(4,'Balcone con serramento, isolamento interno',0,'BW1',0.8,0.8,0.8),
(5,'Angolo convesso, isolamento esterno',0,'Ca',-0.05,0.05,-0.05),
(6,'Angolo concavo, isolamento esterno',0,'Cb',0.15,-0.1,0.15),
(7,'Parete su solaio controterra',0,'GF',0.6,0.6,0.6),
(8,'Solaio interpiano, isolamento esterno',0,'IF',0,0.05,0),
(9,'Parete interna su parete esterna',0,'IW',0,0.05,0),
(10,'Pilastro in parete, isolamento esterno',0,'P',0.05,0.05,0.05),
(11,'Piano pilotis',0,'PP',0.75,0.75,0.75),
(12,'Copertura con parete, isolamento esterno',0,'R',0.5,0.55,0.5),
(13,'Cambio di spessore della parete',0,'S',0.1,0.1,0.1),
(14,'Elementi non omogenei',0,'SN',0.2,0.2,0.2),
(15,'Serramento a filo esterno, davanzale',0,'Wa',0.45,0.45,0.45),
(16,'Serramento in mezzeria, spalla',0,'Wb',0.15,0.15,0.15),
(17,'Cassonetto',0,'SB',0.3,0.3,0.3);
