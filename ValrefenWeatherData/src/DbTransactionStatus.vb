' Result codes for database and transaction operations, where None is 0 and Ok is 1.
Namespace Valrefen.WeatherData
Public Enum DbTransactionStatus
    None
    Ok
    ''' <summary>
    ''' The explicit values group failures: database and transaction failures start at 10, record
    ''' failures at 20, and input data problems at 30.
    ''' </summary>
    FailedToCreateDB = 10
    FailedToCreateTable
    FailedToOpenDBConnection
    FailedToCompressDB
    FailedToBeginTrans
    AlreadyStartedTrans
    FailedToCommitTrans
    FailedToRollbackTrans
    FailedToInsertRecord = 20
    FailedToDeleteRecord
    FailedToUpdateRecord
    FailedToReadRecord
    InvalidFile = 30
    MissingData
    InvalidData
    AlreadyExists
    InvalidFieldToRead
End Enum
End Namespace
