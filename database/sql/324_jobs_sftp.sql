-- Remote servers 11 ConveyorSFTP (AssetCheckInFileImport takes the conveyor's check-in photos from it) and
-- 12 InvoiceReportsSFTP (the report generators put their files there): the SFTP server on this machine
-- (stubs/Sftp/sftp.sh), each in its own root folder. setup.sh keeps them pointed at --sftp-port and the
-- login GALROREN_SFTP_USER / GALROREN_SFTP_PASSWORD.
INSERT INTO dbo.RemoteServerType (ServerTypeID, ServerTypeName) VALUES (9, 'SFTP')
ON CONFLICT (ServerTypeID) DO NOTHING;
INSERT INTO dbo.RemoteServer (RemoteServerID, ServerTypeID, AdminName, DisplayName, ServerName, Port, IsSecure, UserName, LoginPassword, RootFolder, IsSystem)
VALUES (11, 9, 'ConveyorSFTP', 'Conveyor SFTP', '127.0.0.1', (:'sftp_port')::integer, true, :'sftp_user', :'sftp_password', 'conveyor', true),
       (12, 9, 'InvoiceReportsSFTP', 'Invoice Reports SFTP', '127.0.0.1', (:'sftp_port')::integer, true, :'sftp_user', :'sftp_password', 'reports', true)
ON CONFLICT (RemoteServerID) DO UPDATE SET Port = EXCLUDED.Port, UserName = EXCLUDED.UserName, LoginPassword = EXCLUDED.LoginPassword;
