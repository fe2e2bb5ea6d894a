''' <summary>
''' CR's keyed record with the validity and is-new flags that SqlObject answers. Friend, so parts that
''' import both CR and SQLLib still find one IUniqueIDObject.
''' </summary>
Friend Interface IUniqueIDObject
    Inherits CR.IUniqueIDObject
    ReadOnly Property IsValid As Boolean
    ReadOnly Property IsNew As Boolean
End Interface
