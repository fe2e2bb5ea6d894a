Imports System.Text.RegularExpressions
Imports CodeEx.STypes
Imports SQLLib.Attributes
Imports SQLLib.Tables
Imports SQLLib.Utilities

Public Class DdlAndProcedureTests
    ''' <summary>
    ''' Runs of white space are collapsed so the assertions do not depend on the builder's line
    ''' breaks and indentation.
    ''' </summary>
    Private Shared Function OneSpace(s As String) As String
        Return Regex.Replace(s, "\s+", " ").Trim()
    End Function

    <Fact>
    Public Sub TableBuilder_CreateTableAndAddColumns()
        Dim tb As New TableBuilder("AB_ArchTables")
        ' Addcolumn takes name, type, allow-null and size; from the expected SQL, the fifth
        ' argument makes the column the clustered primary key PK_AB_ArchTables and the sixth adds
        ' IDENTITY(1,1).
        tb.Addcolumn("AB_ArchTable_ID", SqlDbType.Int, False, 4, True, True)
        ' A varchar prints its size, varchar( 100), while the BigInt's size 8 is left out.
        tb.Addcolumn("ArchTableName", SqlDbType.VarChar, False, 100)
        tb.Addcolumn("RecordCount", SqlDbType.BigInt, True, 8)
        Assert.Equal("CREATE TABLE [dbo].[AB_ArchTables]( AB_ArchTable_ID Int IDENTITY(1,1) NOT NULL , ArchTableName varchar( 100) NOT NULL , RecordCount BigInt NULL, Constraint [PK_AB_ArchTables] PRIMARY KEY CLUSTERED( [AB_ArchTable_ID] Asc)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON, OPTIMIZE_FOR_SEQUENTIAL_KEY = OFF) ON [PRIMARY]) ON [PRIMARY]",
                     OneSpace(tb.GetCreatetablesql(False)))

        ' A unique-identifier column is NOT NULL once, whatever Allownull says.
        Dim note = tb.Addcolumn("Note", SqlDbType.VarChar, True, 200)
        Dim guid = tb.Addcolumn("Guid", SqlDbType.UniqueIdentifier, True)
        ' Addcolumn returns the ColumnBuilder, and flags set on it afterwards still shape the SQL
        ' built later.
        guid.isuniqueid = True
        Dim flag = tb.Addcolumn("Flag", SqlDbType.Bit, False)
        ' GeatAddcolssql writes one ALTER TABLE for the table name it is given, adding the columns
        ' in list order; the columns need not come from a builder of that table.
        Assert.Equal("ALTER TABLE [dbo].[Orders] ADD Note varchar( 200) NULL, Guid uniqueidentifier NOT NULL, Flag Bit NOT NULL",
                     OneSpace(TableBuilder.GeatAddcolssql("Orders", New List(Of TableBuilder.ColumnBuilder) From {note, guid, flag})))

        ' A key without identity is inserted with the other columns, and an NVarChar keeps its size.
        Dim codes As New TableBuilder("Codes")
        ' Only the fifth flag is set, so Code is the key but gets no identity.
        codes.Addcolumn("Code", SqlDbType.Int, False, 4, True)
        Dim name = codes.Addcolumn("Name", SqlDbType.NVarChar, True, 40)
        ' GetAddnewSQL works from the DataTable that GetDataTable builds, so the key Code becomes
        ' a parameter just like Name.
        Assert.Equal("Insert into Codes (Code,Name) Values (@Code,@Name);", TableBuilder.ColumnBuilder.GetAddnewSQL(codes.GetDataTable(Of DataTable)(True)))
        Assert.Equal("ALTER TABLE [dbo].[Codes] ADD Name NVarChar( 40) NULL",
                     OneSpace(TableBuilder.GeatAddcolssql("Codes", New List(Of TableBuilder.ColumnBuilder) From {name})))
    End Sub

    Public Class Job
        Public Property Id As Long
        <CheckComboProperty(GetType(Customer))>
        Public Property Tags As String
        Public Property State As DayOfWeek
    End Class

    <Fact>
    Public Sub SpCreator_ParameterTypesComeFromTheObjectsProperties()
        Dim sp As New SpCreator(New Job, "RunJob", Nothing)
        ' GetDBType maps by type: Long gives BigInt and the DayOfWeek enum gives SmallInt, while
        ' the name PrimaryKey gives BigInt even for Object.
        Assert.Equal(SqlDbType.BigInt, sp.GetDBType(GetType(Long), "Id"))
        Assert.Equal(SqlDbType.SmallInt, sp.GetDBType(GetType(DayOfWeek), "State"))
        Assert.Equal(SqlDbType.BigInt, sp.GetDBType(GetType(Object), "PrimaryKey"))
        ' An unknown name fails before anything is sent.
        Dim ex = Assert.Throws(Of Exception)(Sub() sp.BuildandExecute({"Id", "Missing"}, {}))
        ' Assert.Throws matches the exact type, so BuildandExecute raises a plain Exception whose
        ' message names the missing property.
        Assert.Equal("cannot find property Missing", ex.Message)

        ' Grid and form builders find a property's CheckComboProperty by its TypeId.
        Dim tw = Discover.GetWrapper(Of Job)()
        ' GetAttribute takes the property name and the attribute's name and returns Nothing for a
        ' property without that attribute; GetPD returns Nothing for an unknown name.
        Assert.Equal(GetType(Customer), CType(tw.GetAttribute("Tags", "CheckComboProperty"), CheckComboProperty).sType)
        Assert.Null(tw.GetAttribute("Id", "CheckComboProperty"))
        Assert.Null(tw.GetPD("Missing"))
    End Sub
End Class
