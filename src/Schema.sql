-- The tables that Report reads. Barcode: characters 23-28 the date (yymmdd), 33-34 the CP, 35-40 the time (hhmmss).
USE Robot;
CREATE TABLE IF NOT EXISTS tblRejectCaseLog (dtmReject datetime, ActualWeight decimal(10,2), Barcode varchar(100), RejectReason varchar(100));

USE Reject;
CREATE TABLE IF NOT EXISTS senzani_history (compname varchar(50), tglproduksi datetime, cp varchar(2), berat decimal(10,2), tgltransaksi datetime);
