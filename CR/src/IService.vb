''' <summary>
''' Generic service over keyed objects: delete check, save, delete, list all and ordered lookup.
''' </summary>
Public Interface IService(Of t As IUniqueIDObject)
    Inherits IGetAllerByName

    Function AllowDelete(obj As t) As NMAllowDelete
    Function SaveObject(obj As t) As Boolean
    Function Delete(obj As t) As Boolean

    Function GetAll() As List(Of t)

End Interface
