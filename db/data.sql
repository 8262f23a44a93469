-- The reference rows the program reads. Run by psql with the variables folder (this machine's
-- folder for the program's files, ending with /) and jar (the PDF tools' jar); settings follow them,
-- other rows already there stay.
SET search_path = dbo, public;

-- Settings (2305696): FieldName2 holds the value.
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1, FieldName2) VALUES
    (2305696, 'AttachmentPath', 'Mails saved from Outlook', :'folder' || 'Mail/'),
    (2305696, 'AttachmentSplitPath', 'Work folder for page ranges', :'folder' || 'Split/'),
    (2305696, 'jar', 'PDF tools', :'jar'),
    (2305696, 'Extension', 'Extensions listed to attach', '.pdf.tif.doc.docx.rar'),
    (2305696, 'ViewAttachmentPath', 'Attachments opened for viewing', :'folder' || 'View/')
ON CONFLICT (TableID, AssistTableValueID) DO UPDATE SET FieldName2 = EXCLUDED.FieldName2;

-- Doc types (699): FieldName1 name, FieldName2 order, FieldName3 short name, FieldName7 'Y' when common.
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1, FieldName2, FieldName3, FieldName7) VALUES
    (699, '1', 'Invoice', '1', 'INV', 'Y'),
    (699, '2', 'Packing List', '2', 'PL', 'Y'),
    (699, '3', 'Bill of Lading', '3', 'BL', 'Y'),
    (699, '4', 'COA', '4', 'COA', 'N'),
    (699, '5', 'Manifest', '5', 'MAN', 'N'),
    (699, '6', 'Customs Declaration', '6', 'CD', 'N')
ON CONFLICT DO NOTHING;

-- Custom doc types (5000126).
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1, FieldName3) VALUES
    (5000126, '101', 'Customs Release', 'CR'),
    (5000126, '102', 'Import License', 'IL')
ON CONFLICT DO NOTHING;

-- Departments (615) offered for scanning; the second by name is the customs (Amilut) one.
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1, FieldName4) VALUES
    (615, 'AI', 'Air Import', 'scan'),
    (615, 'AM', 'Amilut', 'scan'),
    (615, 'OI', 'Ocean Import', 'scan')
ON CONFLICT DO NOTHING;

-- Print-with choices (9008).
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1) VALUES
    (9008, '1', 'Invoice'),
    (9008, '2', 'Customs Declaration')
ON CONFLICT DO NOTHING;

-- Print-with defaults (2345689): customer FieldName1, doc type FieldName2, print-with FieldName3,
-- department FieldName4 (NULL for any).
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1, FieldName2, FieldName3, FieldName4) VALUES
    (2345689, '1', 'C100', '1', '2', NULL)
ON CONFLICT DO NOTHING;

-- Customers whose COA documents need a reference (2305605): FieldName1 customer.
INSERT INTO tbl_AssistTablesValues_new (TableID, AssistTableValueID, FieldName1) VALUES
    (2305605, '1', 'C200')
ON CONFLICT DO NOTHING;
