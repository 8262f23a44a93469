-- The program's database in PostgreSQL: the tables and columns that the SQL in src/ names, and the
-- dbo functions and procedures it calls. The SQL Server stand-in (stubs/SqlServer) runs the program's
-- statements here; the database's search_path is dbo, public.
CREATE SCHEMA IF NOT EXISTS dbo;
SET search_path = dbo, public;

-- T-SQL built-ins the program's statements use.
CREATE FUNCTION isnull(anycompatible, anycompatible) RETURNS anycompatible
    LANGUAGE sql IMMUTABLE AS 'SELECT coalesce($1, $2)';
CREATE FUNCTION getdate() RETURNS timestamp
    LANGUAGE sql STABLE AS 'SELECT localtimestamp(3)';
CREATE OPERATOR + (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);

-- Assist tables: one row per value of a numbered table; FieldName1..7 hold its fields.
CREATE TABLE tbl_AssistTablesValues_new (
    TableID integer NOT NULL,
    AssistTableValueID text NOT NULL,
    FieldName1 text, FieldName2 text, FieldName3 text, FieldName4 text,
    FieldName5 text, FieldName6 text, FieldName7 text,
    Activate integer NOT NULL DEFAULT 1,
    PRIMARY KEY (TableID, AssistTableValueID)
);

CREATE TABLE tbl_Admin_Users (
    UserId integer PRIMARY KEY,
    UserName text NOT NULL
);

CREATE TABLE tbl_Admin_Users_Department (
    UserId integer NOT NULL,
    Department text NOT NULL,
    DefaultDepartment text,
    PRIMARY KEY (UserId, Department)
);

CREATE TABLE Tbl_001_Entities (
    EntityId text PRIMARY KEY,
    EntityName text
);

CREATE TABLE Tbl_001_IM (
    EntityID text PRIMARY KEY REFERENCES Tbl_001_Entities
);

CREATE TABLE Tbl_Country (
    country_code_edi text PRIMARY KEY,
    country_name text
);

CREATE TABLE tbl_Stations (
    StationID text PRIMARY KEY,
    StationName text,
    CountryCodeEdi text,
    Blocked integer
);

-- Shipment files.
CREATE TABLE Tbl_002_Shipment (
    ShipmentNumber bigint PRIMARY KEY,
    OpenDate timestamp,
    ArrivalDate timestamp,
    Department text,
    WaybillType text,
    WaybillNumber text,
    WaybillDigits text,
    MasterWaybillNumber text,
    ImporterCode text,
    SupplierCode text,
    destination text,
    portoforigin text
);

-- Customs (Amilut) files, their 0102 lines and consignments.
CREATE TABLE Tbl_005_Amilut (
    ShipmentNumber bigint PRIMARY KEY,
    OpenDate timestamp,
    ArrivalDate timestamp,
    SugHovala_102 text,
    CustomerCode text,
    WaybillNumber text,
    MasterWaybillNumber text
);

CREATE TABLE Tbl_005_0102 (
    ShipmentNumber bigint NOT NULL,
    LineNumber integer NOT NULL,
    MisparShtarMitanPnimi text,
    MisparMezaheMitan text,
    MisparMizhar text,
    KodNamalPrika text,
    KodNamalTeina text,
    PRIMARY KEY (ShipmentNumber, LineNumber)
);

CREATE TABLE tbl_005_Consignment (
    ShipmentNumber bigint NOT NULL,
    LineNumber integer NOT NULL,
    TransportContractDocument_ID text,
    TransportContractDocument_SecondCargoID text,
    TransportContractDocument_ThirdCargoID text,
    LoadingLocation_ID text,
    UnLoadingLocation_ID text,
    PRIMARY KEY (ShipmentNumber, LineNumber)
);

-- Attachments: the row the grid lists, and the row that holds the file's bytes.
CREATE TABLE tbl_027_ModuleAttachments (
    ModuleType text NOT NULL,
    ModuleID text NOT NULL,
    LineNumber integer NOT NULL,
    DateAdded timestamp,
    AddedbyUser text,
    Description text,
    FileName text,
    Path text,
    FileSize bigint,
    DocType text,
    Reference text,
    PrintWith integer,
    PRIMARY KEY (ModuleType, ModuleID, LineNumber)
);

CREATE TABLE tbl_Import_Attachment (
    ModuleType text NOT NULL,
    ModuleID text NOT NULL,
    LineNumber integer NOT NULL,
    Body bytea,
    PRIMARY KEY (ModuleType, ModuleID, LineNumber)
);

-- FieldName<p_field> of the value p_key of assist table p_table.
CREATE FUNCTION udf_AsistValue(p_table integer, p_key text, p_field integer) RETURNS text
    LANGUAGE sql STABLE AS $$
    SELECT CASE p_field WHEN 1 THEN FieldName1 WHEN 2 THEN FieldName2 WHEN 3 THEN FieldName3
                        WHEN 4 THEN FieldName4 WHEN 5 THEN FieldName5 WHEN 6 THEN FieldName6
                        WHEN 7 THEN FieldName7 END
    FROM tbl_AssistTablesValues_new v WHERE v.TableID = p_table AND v.AssistTableValueID = p_key
$$;

-- The key of the value of assist table p_table whose FieldName<p_field> is p_value.
CREATE FUNCTION udf_AsistKey(p_table integer, p_value text, p_field integer) RETURNS text
    LANGUAGE sql STABLE AS $$
    SELECT v.AssistTableValueID FROM tbl_AssistTablesValues_new v
    WHERE v.TableID = p_table
      AND p_value = CASE p_field WHEN 1 THEN FieldName1 WHEN 2 THEN FieldName2 WHEN 3 THEN FieldName3
                             WHEN 4 THEN FieldName4 WHEN 5 THEN FieldName5 WHEN 6 THEN FieldName6
                             WHEN 7 THEN FieldName7 END
    ORDER BY v.AssistTableValueID LIMIT 1
$$;

-- The name of an entity (importer, supplier, ...) by its code.
CREATE FUNCTION udf_EntityName_Various(kind text, code text, shipment bigint) RETURNS text
    LANGUAGE sql STABLE AS 'SELECT EntityName FROM Tbl_001_Entities WHERE EntityId = code';

-- 1 when the file is a customs (Amilut) file with no shipment file, else 0.
CREATE FUNCTION UDF_IsFileAmilutOnly(shipment bigint) RETURNS integer
    LANGUAGE sql STABLE AS $$
    SELECT CASE WHEN EXISTS (SELECT 1 FROM Tbl_005_Amilut a WHERE a.ShipmentNumber = shipment)
                 AND NOT EXISTS (SELECT 1 FROM Tbl_002_Shipment s WHERE s.ShipmentNumber = shipment)
                THEN 1 ELSE 0 END
$$;

-- The active values of an assist table.
CREATE FUNCTION sp_GetTableFromAssistByTableID(TableID integer)
    RETURNS TABLE ("AssistTableValueID" text, "FieldName1" text, "FieldName2" text, "FieldName3" text,
                   "FieldName4" text, "FieldName5" text, "FieldName6" text, "FieldName7" text)
    LANGUAGE sql STABLE AS $$
    SELECT AssistTableValueID, FieldName1, FieldName2, FieldName3, FieldName4, FieldName5, FieldName6, FieldName7
    FROM tbl_AssistTablesValues_new v WHERE v.TableID = sp_GetTableFromAssistByTableID.TableID AND Activate = 1
$$;

-- The files of a department opened between two dates (MM/dd/yy), optionally of one importer (by
-- its code), waybill type or file number; customs files when FilesTypes is 'Amilut'.
CREATE FUNCTION sp_OutlookAttachmentsFilesQuery(FilesTypes text, sShipmentNumber text,
        FromOpenDateTime text, ToOpenDateTimePicker text, txtImporterName text, txtImporterCode text,
        cmbDepartment text, selectedWbTypeCode text)
    RETURNS TABLE ("ShpNo" bigint, "AWB" text, "Dep" text, "Importer" text, "Origin" text,
                   "Supplier" text, "WbType" text)
    LANGUAGE sql STABLE AS $$
    SELECT s.ShipmentNumber, s.WaybillNumber, s.Department, udf_EntityName_Various('IM', s.ImporterCode, s.ShipmentNumber),
           s.portoforigin, udf_EntityName_Various('SU', s.SupplierCode, s.ShipmentNumber), s.WaybillType
    FROM Tbl_002_Shipment s
    WHERE FilesTypes <> 'Amilut'
      AND s.OpenDate >= to_date(FromOpenDateTime, 'MM/DD/YY')
      AND s.OpenDate < to_date(ToOpenDateTimePicker, 'MM/DD/YY') + 1
      AND s.Department = cmbDepartment
      AND (selectedWbTypeCode = 'All' OR s.WaybillType = selectedWbTypeCode)
      AND (coalesce(txtImporterName, '') = '' OR s.ImporterCode = txtImporterName)
      AND (coalesce(sShipmentNumber, '') = '' OR s.ShipmentNumber::text = sShipmentNumber)
    UNION ALL
    SELECT a.ShipmentNumber, coalesce(a.WaybillNumber, a.MasterWaybillNumber), 'AM',
           udf_EntityName_Various('IM', a.CustomerCode, a.ShipmentNumber), NULL, NULL, NULL
    FROM Tbl_005_Amilut a
    WHERE FilesTypes = 'Amilut'
      AND a.OpenDate >= to_date(FromOpenDateTime, 'MM/DD/YY')
      AND a.OpenDate < to_date(ToOpenDateTimePicker, 'MM/DD/YY') + 1
      AND (coalesce(txtImporterName, '') = '' OR a.CustomerCode = txtImporterName)
      AND (coalesce(sShipmentNumber, '') = '' OR a.ShipmentNumber::text = sShipmentNumber)
    ORDER BY 1 DESC
$$;
