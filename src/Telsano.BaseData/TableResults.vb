''' <summary>行の状態（TableGateway.GetRowState）</summary>
Public Enum RowStatus
    ''' <summary>
    ''' Value 0, so an unassigned RowStatus variable or field reads as Empty.
    ''' </summary>
    Empty
    Added
    Deleted
    Detached
    Modified
    Unchanged
End Enum

''' <summary>データベース上の行との比較結果（TableGateway.CheckConflict）</summary>
Public Enum CheckResult
    NoData
    NoModify
    Modified
    Deleted
    Added
End Enum

''' <summary>行の削除結果（TableGateway.DeleteRow）</summary>
Public Enum DeleteResult
    ''' <summary>
    ''' Value 0, so a DeleteResult that was never assigned reads as Success.
    ''' </summary>
    Success
    RowNotFound
    StatusInvalid
End Enum

''' <summary>行の保存結果（TableGateway.SaveRow）</summary>
Public Enum SaveResult
    ''' <summary>
    ''' Value 0, so a SaveResult that was never assigned reads as Success.
    ''' </summary>
    Success
    NoData
    NoModify
    Conflict
    Danger
End Enum

''' <summary>行の再読込結果（TableGateway.ReloadRow）</summary>
Public Enum ReloadResult
    NoData
    GetDataBack
    GetNewData
End Enum
