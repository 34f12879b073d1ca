''' <summary>
''' Outcomes that connecting to the archive's IMAP server reports; None means success.
''' </summary>
Public Enum ConnError
    None
    OutlookImportDeactivated
    OutlookNotConnected
    UmaImportFolderIsNothing
    UmaWrongCredentials
    UmaSocketError
    Unknown
End Enum
