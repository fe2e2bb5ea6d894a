Imports SQLLib.ObjectBased

' Bpobject records: a region listing its customers (the one-to-many join fills Custs) and the customers.

Public Class Region
    Inherits BPRecord
    ''' <summary>
    ''' Holder names the properties that queries and DBFGen address; the tests pass its fields, such
    ''' as h.Name, instead of strings.
    ''' </summary>
    Public Class Holder
        Inherits BPHolder
        Public RName As New BuilderProp("RName")
        ''' <summary>
        ''' In the tests, an inner join through Custs reads Cust rows keyed by RegionID, which is
        ''' this record's primary key name, and collects them into the Custs list.
        ''' </summary>
        Public Custs As New ListProp("Custs")
        Public Sub New()
            MyBase.New(GetType(Region))
        End Sub
    End Class
    Public Property RName As String
    Public Property Custs As List(Of Cust)
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Regions"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "RegionID"
        End Get
    End Property
    Public Overrides Function GetNewBPholder() As BPHolder
        Return New Holder
    End Function
End Class

Public Class Cust
    Inherits BPRecord
    Public Class Holder
        Inherits BPHolder
        Public Name As New BuilderProp("Name")
        Public Region As New ParentProp("Region")
        Public Sub New()
            MyBase.New(GetType(Cust))
        End Sub
    End Class
    Public Property Name As String
    Public Property Region As Region
    Public Overrides ReadOnly Property GetTableName As String
        Get
            Return "Cust"
        End Get
    End Property
    Public Overrides ReadOnly Property PrimaryKeyName As String
        Get
            Return "CustID"
        End Get
    End Property
    Public Overrides Function GetNewBPholder() As BPHolder
        Return New Holder
    End Function
End Class
