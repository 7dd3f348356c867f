-- Workbench project South: two 8000 controllers and their tags.
CREATE TABLE Controllers (Name Nvarchar(50));
INSERT INTO Controllers VALUES ('SAXE1');
INSERT INTO Controllers VALUES ('SAXE2');
CREATE TABLE RemoteDeviceMapping (PLC Nvarchar(50), RmtDeviceName Nvarchar(50), AXEPortNo Int, RemoteDevNode Int, RemoteIP Int, RemoteSocket Int, ResponseTimeOut Int, FunctionCode Int, LocalRegSpace Int, LocalRegAddr Int, RemoteRegAddr Int, ScanRate Int, NumberRegs Int, Point_ID Nvarchar(50), CommandDelay Int, PackMethod Int, RemoteDevNode_BU Int, RemoteIP_BU Int, Active Nvarchar(1));
CREATE TABLE Datf_SAXE1 (Point_ID Nvarchar(50), PLC_Addr Nvarchar(10), Datf Nvarchar(10));
INSERT INTO Datf_SAXE1 VALUES ('SAXE1_ALARM', '000005', 'DO');
INSERT INTO Datf_SAXE1 VALUES ('MOTOR3_OK', '100003', 'DI');
INSERT INTO Datf_SAXE1 VALUES ('TEMP3', '300010', 'N16');
INSERT INTO Datf_SAXE1 VALUES ('HEAT3_OUT', '400011', 'N17');
INSERT INTO Datf_SAXE1 VALUES ('Tag25', '300099', 'N16');
CREATE TABLE Datf_SAXE2 (Point_ID Nvarchar(50), PLC_Addr Nvarchar(10), Datf Nvarchar(10));
INSERT INTO Datf_SAXE2 VALUES ('SAXE2_RUN', '000001', 'DO');
INSERT INTO Datf_SAXE2 VALUES ('DOOR4_OK', '100002', 'DI');
INSERT INTO Datf_SAXE2 VALUES ('WEIGHT4', '300003', 'F27');
INSERT INTO Datf_SAXE2 VALUES ('RATE4_CTR', '400004', 'N17');
