Imports CR

Namespace Serv
''' <summary>
''' The full typed service of SQLService(Of t): CR's IService plus the getters and partial saves that
''' take SqlObject.JoinInfo queries.
''' </summary>
Public Interface IService(Of t As SqlObject)
    Inherits CR.IService(Of t)
    ''' <summary>
    ''' isdbfail is ByRef, so an implementation can report a database failure separately from the
    ''' returned record.
    ''' </summary>
    Function GetOnecheckdbfail(ji As SqlObject.JoinInfo, ByRef isdbfail As Boolean) As t
    Function GetOne(ji As SqlObject.JoinInfo) As t
    Function GetOneByParent(prop As String, parent As SqlObject) As t
    Function GetOneandParents(prop As String) As t
    Function GetOne() As t
    ''' <summary>
    ''' Like GetOnecheckdbfail, the ByRef flag carries the error state back to the caller.
    ''' </summary>
    Function GetOneCheckerr(ByRef hasDBerr As Boolean) As t
    Function GetIDDict_All(Of c)() As Dictionary(Of c, t)
    Function GetTableRowcount() As Integer
    Function GetEarliest(count As Integer) As List(Of t)
    Function GetTableRowcount(tablename As String) As Integer
    Sub Copy(sourceobj As t, targetobj As t)
    Function GetClone(obj As t) As Object
    Function GetAllHashTable() As Hashtable
    Function GetAllOf(Of c As {t, New})() As List(Of c)
    ''' <summary>
    ''' Both options have defaults, so SaveObjectprops(obj) passes neither a list nor an exclusion.
    ''' </summary>
    Function SaveObjectprops(obj As t, Optional lstprop As IEnumerable(Of String) = Nothing, Optional excludeprop As String = "") As Boolean
    ''' <summary>
    ''' ParamArray lets callers list names inline, as in SaveObjectwithProps(obj, "Name", "Date").
    ''' </summary>
    Function SaveObjectwithProps(obj As t, ParamArray props() As String) As Boolean
    ''' <summary>
    ''' This and SaveObjectThreeProperties take CR.IUniqueIDObject, not t, unlike the one- and
    ''' two-property saves.
    ''' </summary>
    Function SaveObjectFourProperties(obj As CR.IUniqueIDObject, sprop1 As String, sprop2 As String, sprop3 As String, sprop4 As String) As Boolean
    Function SaveObjectThreeProperties(obj As CR.IUniqueIDObject, sprop1 As String, sprop2 As String, sprop3 As String) As Boolean
    Function SaveObjectTwoProperties(obj As t, sprop1 As String, sprop2 As String) As Boolean
    Function SaveObjectOneProperty(obj As t, sprop As String) As Boolean
    Function SaveObjectExcludingOneProperty(obj As t, exsprop As String) As Boolean
    Function SaveObjectWithPropertyList(obj As t, lstprop As IEnumerable(Of String)) As Boolean
    Function GetDictPK(Of c)() As Dictionary(Of c, t)
    Function GetAllByName() As IList
    ''' <summary>
    ''' Keys are Integer here, while GetDictPK and GetIDDict_All take the key type as c.
    ''' </summary>
    Function GetAllDictPK(Optional ByVal parentprop As String = "", Optional ByVal parentparentprop As String = "") As Dictionary(Of Integer, t)
    ''' <summary>
    ''' sdateProp may be omitted; ArchDataServ declares an Overloads GetLast(tableName, dateProp)
    ''' beside this one with both arguments required.
    ''' </summary>
    Function GetLast(Optional sdateProp As String = "") As t
End Interface
End Namespace
