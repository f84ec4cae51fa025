''' <summary>
''' What the field service tells of one field. A Structure, so an array slot that GetFieldInfo leaves
''' unfilled reads as isValid = False.
''' </summary>
Public Structure BloomFieldInfo
    Public mnemonic As String
    Public dataType As String
    Public description As String
    Public ftype As String
    Public overrideList As String()
    Public documentation As String
    Public isValid As Boolean
End Structure
