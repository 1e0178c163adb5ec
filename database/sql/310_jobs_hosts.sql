-- Jobs that talk to outside hosts (SMTP, blob storage; RemoteServer rows of 011_seed_start.sql): the
-- procedures they call, in their plainest working form. Defined here instead of 210_functions_silos.sql
-- (their generated definitions were taken out of it): usp_SaveFileRef, usp_ProcessSalesOrderLine_RepatAllOwnerEmailSent
-- (its list, usp_GetSalesOrderLine_RepatAllOwnerEmailList, is in 395 beside the list's recipients).

-- Silos/FileRef.Save: a new FileRef's blob is named by its FileRefID (FileUploadHelper/BlobUploadHelper upload
-- it as fileRefID.ToString()), so that is its FileStorageName, by which downloads, e-mail attachments
-- (MainFormHelpers.ViewItem, EmailHelper.AddAttachment) and the FileChecker job find the blob.
CREATE FUNCTION dbo.usp_SaveFileRef(FileChecksum text DEFAULT NULL, FileExtension text DEFAULT NULL, FileName text DEFAULT NULL,
    INOUT FileRefID integer DEFAULT NULL, FileSubTypeID integer DEFAULT NULL, WebUID integer DEFAULT NULL,
    FileSizeMB numeric DEFAULT NULL, ClientID integer DEFAULT NULL)
LANGUAGE plpgsql AS $$
#variable_conflict use_column
BEGIN
    IF $4 IS NULL OR $4 = 0 THEN
        INSERT INTO dbo.FileRef AS t (FileChecksum, FileExtension, FileName, FileSubTypeID, WebUID, FileSizeMB, ClientID)
        VALUES ($1, $2, $3, $5, $6, $7, $8) RETURNING t.FileRefID INTO usp_SaveFileRef.FileRefID;
        UPDATE dbo.FileRef AS t SET FileStorageName = t.FileRefID::text WHERE t.FileRefID = usp_SaveFileRef.FileRefID;
    ELSE
        UPDATE dbo.FileRef AS t SET FileChecksum = $1, FileExtension = $2, FileName = $3, FileSubTypeID = $5, WebUID = $6,
            FileSizeMB = $7, ClientID = $8 WHERE t.FileRefID = $4;
    END IF;
END $$;

-- Silos/SalesOrderLine_RepatAllOwnerEmailSent: the line's all-owner e-mail has gone (AllOwnerEmailSent, 5).
CREATE FUNCTION dbo.usp_ProcessSalesOrderLine_RepatAllOwnerEmailSent(SalesOrderLineID integer DEFAULT NULL)
RETURNS void LANGUAGE sql AS $$
    UPDATE dbo.SalesOrderLine l SET RepatAllOwnerEmailSentDateTime = localtimestamp, RepatAssetStatusID = 5
    WHERE l.SalesOrderLineID = $1;
$$;
