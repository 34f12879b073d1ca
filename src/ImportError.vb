''' <summary>
''' Outcomes an import reports: None, failures of appending, connection, folder and files, and
''' several kinds of license refusal.
''' </summary>
Public Enum ImportError
    None
    AppendFailed
    ConnectionLost
    ImportFolderNotFound
    TempFileError
    IOError
    Unknown
    LicenseInvalid
    LicenseExpired
    FreeLicenseExpired
    LicenseInvalidUser
    LicenseInvalidAccLimit
    LicenseInvalidSpuser
    LicenseCannotLockFile
    LicenseUserNotInArcvhiveList
    LicenseExceedLicensedUsers
    LicenseDirectoryNotExist
End Enum
