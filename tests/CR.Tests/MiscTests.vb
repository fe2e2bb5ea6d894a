Imports System.ComponentModel.DataAnnotations
Imports CR.Dicts
Imports CR.DB.Objects.NewValidaion.CustomAttributes
Imports CR.ValidationBase

' Dictionaries, binding helpers, dates and validation.
Public Class MiscTests

    ''' <summary>
    ''' The values 0 and 3 are not adjacent. This lets the tests tell an enum's number from its
    ''' position in a list. The underscores become spaces in display text.
    ''' </summary>
    Public Enum Choice
        Not_Set = 0
        This_Week = 3
    End Enum

    <Fact>
    Public Sub DictionariesStoreByOneTwoAndThreeKeys()
        ' DictionaryOfList keeps every value added under a key, in the order the values were
        ' added.
        Dim dl As New DictionaryOfList(Of String, Integer)
        dl.Add("a", 1)
        dl.Add("a", 2)
        Assert.True(dl.Contains("a", 2))
        Assert.Equal({1, 2}, dl("a").ToArray)

        Dim tk As New TwokeyDictionary(Of String, Integer, String)
        tk.AddItem("x", 1, "x1")
        tk.AddItem("x", 2, "x2")
        tk.AddItem("y", 1, "y1")
        ' Adding the existing pair ("x", 1) again does not replace it. TryGetValue still gives
        ' "x1", and ItemCount counts three distinct pairs.
        tk.AddItem("x", 1, "ignored")
        Dim v As String = Nothing
        Assert.True(tk.TryGetValue("x", 1, v))
        Assert.Equal("x1", v)
        ' GetKeyBList gathers the values stored under second key 1 across all first keys, in the
        ' order "x" then "y".
        Assert.Equal({"x1", "y1"}, tk.GetKeyBList(1).ToArray)
        Assert.Equal(3, tk.ItemCount)
        tk.Remove("y", 1)
        ' Removing the only pair under "y" also removes the "y" outer key.
        Assert.False(tk.ContainsKey("y"))

        ' TwoKeyDictofList keeps every value added under the same key pair.
        Dim tl As New TwoKeyDictofList(Of Integer, Integer, String)
        tl.Add(1, 2, "a")
        tl.Add(1, 2, "b")
        Dim lst As List(Of String) = Nothing
        Assert.True(tl.TryGetValue(1, 2, lst))
        Assert.Equal({"a", "b"}, lst.ToArray)

        Dim th As New ThreeKeyDict(Of Integer, Integer, Integer, String)
        th.Add(1, 2, 3, "v")
        Dim d As Dictionary(Of Integer, String) = Nothing
        Assert.True(th.TryGetDict(1, 2, d))
        Assert.Equal("v", d(3))
        ' The expected text shows the count and the key of a one-entry dictionary.
        Assert.Equal("dictionary count = 1 key 3", Utility.GetKeystring(d))
    End Sub

    Public Class Person
        Public Property Name As String
        Public Property Age As Integer
    End Class

    <Fact>
    Public Sub BindingHelpersWrapEnumsStringsAndProperties()
        ' Members are listed in value order, with underscores shown as spaces.
        Dim ew = EnumWrapper.CreateListFromEnum(Of Choice)()
        Assert.Equal({"Not Set", "This Week"}, ew.Select(Function(w) w.SpacedString).ToArray)
        Assert.Equal(Choice.This_Week, ew(1).EnumValue)
        Dim sw = StringWrapper.CreateListFromEnum(Of Choice)()
        Assert.Equal("This Week", sw(1).EnumString)
        ' IntValue is the enum's number, 3, not the list index 1.
        Assert.Equal(3, sw(1).IntValue)
        Assert.Equal({"a", "b"}, StringWrapper.Getstringlist(StringWrapper.CreateList({"a", "b"})).ToArray)
        Dim kvl = KV.GetEnumListofKVP(Of Choice)()
        Assert.Equal("Not Set", kvl(0).Value)
        Assert.Equal(Choice.This_Week, kvl(1).Key)
        Assert.Equal({0, 3}, KV.EKeyValue.GetEnumList(Of Choice)().Select(Function(k) k.Key).ToArray)
        ' PropertyHelper gets and sets properties by name. A name that matches no property yields
        ' Nothing rather than an exception.
        Dim ph As New PropertyHelper(Of Person)
        Dim p As New Person With {.Name = "Ann"}
        ph.SetValue("Age", p, 41)
        Assert.Equal(41, p.Age)
        Assert.Equal("Ann", ph.GetValue("Name", p))
        Assert.True(ph.IsPropertyType(Of Integer)("Age"))
        Assert.Null(ph.GetValue("Missing", p))
    End Sub

    <Fact>
    Public Sub DatesFormatParseAndRanges()
        Dim dt = #2024-03-05 14:07:09#
        Assert.Equal("'2024-03-05 14:07:09'", DateFMT.GetSqlstring(dt))
        Dim back As Date
        ' ConvertLongDate reads the day first. Its result must equal dt, including the time.
        Assert.True(DateFMT.ConvertLongDate("05/03/2024 14:07:09", back))
        Assert.Equal(dt, back)
        ' ConvertExtraLongDate also reads the fraction after the seconds, so ".250" becomes 250
        ' milliseconds.
        Assert.True(DateFMT.ConvertExtraLongDate("05/03/2024 14:07:09.250", back))
        Assert.Equal(250, back.Millisecond)
        Assert.Equal("14:07:09", DateFMT.GetShortTime(dt))

        Dim se As New CR.Dates.StartEndTimes(#2024-03-05 08:00:00#, #2024-03-05 10:00:00#)
        ' Worked example: the span from 08:00 to 10:00 is two hours, and NextTime is expected to
        ' be the end plus that span, 12:00.
        Assert.Equal(#2024-03-05 12:00:00#, se.NextTime)
        Dim changed As New List(Of String)
        ' The handler is attached after construction, so only the changes below are recorded.
        AddHandler se.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)
        se.StartDate = #2024-04-01 17:30:00#
        ' A start set at 17:30 is expected to give a ReportStart of 08:00 that same day.
        Assert.Equal(#2024-04-01 08:00:00#, se.ReportStart)
        se.SetInterval(DateInterval.Day, 1)
        Assert.Equal(#2024-04-02 08:00:00#, se.ReportEnd)
        Assert.Equal(DateInterval.Day, se.GetNearestPeriod())
        ' Setting StartDate and then SetInterval together are expected to raise exactly these two
        ' notifications, in this order.
        Assert.Equal({"StartDate", "EndDate"}, changed.ToArray)
    End Sub

    ''' <summary>
    ''' The rules are registered in the constructor. Errors walks the validators and collects
    ''' "Property:message" for each rule that fails.
    ''' </summary>
    Public Class Site
        Inherits ValidatingObject
        Public Property Name As String
        Public Property Remote As Boolean
        Public Property Host As String
        Public Property Count As Integer
        Public Property Users As List(Of String)
        Public Sub New()
            AddRequiredString("Name", "site name")
            AddMaxStringLength("Host", 9)
            AddGreaterThanZero("Count")
            ' Host is required only when Remote is True, so that rule stays quiet while Remote is
            ' False.
            AddRequiredonConditionlValidator("Remote", True, "Host", "host")
            AddRequiredListValues("Users", "user")
        End Sub
        Public Function Errors() As List(Of String)
            Dim lst As New List(Of String)
            For Each r In validators.Values
                Dim serr = ""
                If Not r.CheckValidate(Me, serr) Then lst.Add(r.PropertyName & ":" & serr)
            Next
            Return lst
        End Function
    End Class

    <Fact>
    Public Sub ValidatingObjectRulesReportEachFailure()
        ' Each failure is set up on purpose: an empty Name, a 10-character Host, a negative Count
        ' and Users left as Nothing. The expected list follows the order in which the rules were
        ' registered.
        Dim s As New Site With {.Name = "", .Remote = False, .Host = "0123456789", .Count = -1}
        Assert.Equal({"Name:Please choose a site name", "Host:Host is beyond the maximum length of 9",
                      "Count:Count cannot be negative", "Users:Please choose at least one user"}, s.Errors.ToArray)
        s.Name = "Main"
        ' An empty Host passes, because it is within the length limit and Remote is False.
        s.Host = ""
        ' Zero is accepted by the Count rule, and only negatives fail it.
        s.Count = 0
        s.Users = New List(Of String) From {"u"}
        Assert.Empty(s.Errors)
    End Sub

    Public Class PortSetting
        <IntGreaterthan(1023)>
        Public Property Port As Integer
        <IntNotequalto(0)>
        Public Property Id As Integer
        <ValidIpAddress>
        Public Property Address As String
    End Class

    ''' <summary>
    ''' With validateAllProperties set to True, every property attribute is checked. Sorting the
    ''' member names keeps the result independent of the order in which the attributes run.
    ''' </summary>
    Private Shared Function Invalid(o As Object) As String()
        Dim res As New List(Of ValidationResult)
        Validator.TryValidateObject(o, New ValidationContext(o), res, True)
        Return res.SelectMany(Function(r) r.MemberNames).OrderBy(Function(n) n).ToArray
    End Function

    <Fact>
    Public Sub DataAnnotationAttributesValidate()
        Assert.Empty(Invalid(New PortSetting With {.Port = 2525, .Id = 4, .Address = "127.0.0.1"}))
        ' 80 is not above 1023, 0 is the excluded Id, and "no.such" is not an IP address, so all
        ' three properties fail.
        Assert.Equal({"Address", "Id", "Port"}, Invalid(New PortSetting With {.Port = 80, .Id = 0, .Address = "no.such"}))
    End Sub
End Class
