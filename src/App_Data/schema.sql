CREATE TABLE SessionRecordings (
    SessionRecordingID INT NOT NULL PRIMARY KEY,
    StartTime DATETIME NOT NULL,
    HostName NVARCHAR(255),
    RemoteConnectionType NVARCHAR(50),
    UserID NVARCHAR(100),
    AuthenticatingUserID NVARCHAR(100),
    FileName NVARCHAR(255),
    InProgress BIT NOT NULL DEFAULT 0,
    SiteLocation NVARCHAR(100),
    IPAddress NVARCHAR(45),
    TotalSessionTime NVARCHAR(20)
);
