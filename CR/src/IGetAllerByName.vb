''' <summary>
''' Returns an untyped IList for a given INameObject.
''' </summary>
Public Interface IGetAllerByName
    Function GetAllByOrderFromObj(obj As INameObject) As IList

End Interface
