' Starts the stubs/ SQL Server stand-in on a new database file for the tests.
Public Class StubServer
    Implements IDisposable
    ''' <summary>
    ''' The fixed temporary path is shared by the stub and by each test's direct SQLite connection,
    ''' so both see the same rows.
    ''' </summary>
    Public ReadOnly Database As String = Path.Combine(Path.GetTempPath(), "sample-tests.db")
    ReadOnly server As Process

    Public Sub New()
        Dim root = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
        ' With the file gone, the stub finds no database and creates it from schema.sql, so each
        ' run starts from the schema alone.
        File.Delete(Database)
        server = Process.Start(New ProcessStartInfo("mono", String.Join(" ", Path.Combine(root, "stubs/bin/Debug/net48/SqlServerStub.exe"), Database, Path.Combine(root, "src/schema.sql"))) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' ReadLine blocks until the stub prints its line, which it writes only after its listener
        ' has started; the form's first connection therefore cannot be refused.
        server.StandardOutput.ReadLine() ' listening
        ' One pooled connection: a click that leaves its connection open makes the next Open time out.
        Dim settings = GetType(Form1).Assembly.GetType("sample.My.MySettings").GetProperty("Default").GetValue(Nothing)
        ' The indexer writes into the application's default settings object, so every connection
        ' the form opens afterwards uses the lengthened string.
        settings("sampleConnectionString") &= ";Max Pool Size=1;Connect Timeout=2"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the process is stopped; the database file stays until the next fixture deletes it.
        server.Kill()
    End Sub
End Class

Public Class Form1Tests
    Implements IClassFixture(Of StubServer), IDisposable
    ''' <summary>
    ''' This connection bypasses the stub to seed tables and read results straight from the file.
    ''' </summary>
    ReadOnly db As SqliteConnection
    ReadOnly form As New Form1()

    Public Sub New(server As StubServer)
        db = New SqliteConnection("Data Source=" & server.Database)
        db.Open()
        ' Taken IDs 1, 2 and 4 with rooms 100, 101 and 103 make ID 3 and room 102 the lowest free
        ' pair that the start test expects.
        Query("delete from tblname; delete from tboffinfo;
               insert into tblname values ('1', 'Ann', 'Lee', '100'), ('2', 'Bob', 'Ray', '101'), ('4', 'Cy', 'Sun', '103');
               insert into tboffinfo values ('7', 'Ivy', 'Oak', 'Office A'), ('8', 'Joe', 'Elm', 'Office B')")
        ' Seeding comes before Show, since the form's start values are checked against these rows.
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        db.Close()
    End Sub

    Function Query(sql As String) As Object
        Using command As New SqliteCommand(sql, db)
            Return command.ExecuteScalar()
        End Using
    End Function

    Function Rows() As String
        ' Gives one string of the rows in ID order, for example "1 Ann Lee 100, 2 Bob Ray 101, 4
        ' Cy Sun 103".
        Return Query("select group_concat(ID || ' ' || Name || ' ' || Last || ' ' || Room, ', ') from (select * from tblname order by ID)")
    End Function

    Function Control(name As String) As Object
        ' The result is an Object, so callers reach Text, PerformClick and DataSource late-bound.
        Return form.Controls(name)
    End Function

    ' Clicks a button whose handler shows a MsgBox; closes the box and returns its text.
    Function ClickForMessage(button As String) As String
        Dim message As String = Nothing
        ' Ticks run on the UI thread while the modal box pumps messages. If no box ever opens, the
        ' timer is disposed after the click and message stays Nothing.
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms
                                        If box IsNot form Then
                                            ' Stopping first keeps a later tick from reading a box
                                            ' that is already closing.
                                            closer.Stop()
                                            message = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                            box.Close()
                                            Exit For
                                        End If
                                    Next
                                End Sub
        closer.Start()
        ' PerformClick returns only after the handler and any box it showed have finished.
        Control(button).PerformClick()
        closer.Dispose()
        Return message
    End Function

    <Fact>
    Public Sub StartShowsLowestFreeIdAndRoomAndTheOfficeList()
        Assert.Equal("3", Control("txtid").Text)
        Assert.Equal("102", Control("txtroom").Text)
        Assert.Equal({"Office A", "Office B"}, CType(Control("ComboBox1"), ComboBox).Items.Cast(Of Object)())
        Assert.Equal("Ivy", Control("dv1").DataSource.Rows(0)("Name"))
    End Sub

    <Fact>
    Public Sub SaveInsertsTheRowAndMovesToTheNextFreeId()
        Control("txtn").Text = "Dee"
        Control("txtlast").Text = "Fox"
        Control("btnsave").PerformClick()
        Assert.Equal("1 Ann Lee 100, 2 Bob Ray 101, 3 Dee Fox 102, 4 Cy Sun 103", Rows())
        ' With IDs 1 to 4 now taken, the next free ID is 5 and the next room is 104.
        Assert.Equal({"5", "104"}, {Control("txtid").Text, Control("txtroom").Text})
        Assert.Equal({"Office A", "Office B"}, CType(Control("ComboBox1"), ComboBox).Items.Cast(Of Object)())
        Assert.Equal(4, Control("dv1").DataSource.Rows.Count)
    End Sub

    <Fact>
    Public Sub EditChangesNameAndLastButNotRoom()
        Control("txtid").Text = "2"
        Control("txtn").Text = "Bert"
        Control("txtlast").Text = "Rye"
        Control("btnedit").PerformClick()
        Control("txtlast").Text = "Ray"
        ' The second click keeps the name Bert, which only row 2 holds, so no box may appear.
        Assert.Null(ClickForMessage("btnedit")) ' the row keeps its own name
        Assert.Equal("1 Ann Lee 100, 2 Bert Ray 101, 4 Cy Sun 103", Rows())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheRowAndFreesItsId()
        Control("txtid").Text = "2"
        Control("btndelete").PerformClick()
        Assert.Equal("1 Ann Lee 100, 4 Cy Sun 103", Rows())
        ' Deleting ID 2 makes it the lowest free ID again.
        Assert.Equal("2", Control("txtid").Text)
        Control("txtid").Text = "4"
        Control("btndelete").PerformClick()
        Assert.Equal("1 Ann Lee 100", Rows())
        Assert.Equal(1, Control("dv1").DataSource.Rows.Count)
    End Sub

    <Fact>
    Public Sub DoubleClickPicksIdNameAndLastOfTheRow()
        Dim grid As DataGridView = Control("dv1")
        grid.CurrentCell = grid.Rows(1).Cells(0)
        ' The protected handler is invoked by reflection to raise the grid's double-click on the
        ' current cell. Row 1 is Joe with ID 8, and the room box keeps 102.
        GetType(DataGridView).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)})
        Assert.Equal({"8", "Joe", "Elm", "102"}, {Control("txtid").Text, Control("txtn").Text, Control("txtlast").Text, Control("txtroom").Text})
    End Sub

    <Theory>
    <InlineData("btnsave", "1", "Zed", "Data already exist")>
    <InlineData("btnsave", "3", "Ann", "The name already taken")>
    <InlineData("btnedit", "2", "Ann", "Name already taken")>
    Public Sub TakenIdOrNameShowsItsMessageAndChangesNothing(button As String, id As String, name As String, message As String)
        Dim before = Rows()
        Control("txtid").Text = id
        Control("txtn").Text = name
        Assert.Equal(message, ClickForMessage(button))
        ' A second click must give the same message. If the first click left its connection open,
        ' the single pooled connection would make this one time out.
        Assert.Equal(message, ClickForMessage(button))
        Assert.Equal(before, Rows())
        Assert.Equal(3, Control("dv1").DataSource.Rows.Count)
    End Sub
End Class
