' Manages records in tblname through one form. On load and after each insert it proposes the next
' free ID (counting up from 1) and room (counting up from 100) by querying one candidate at a
' time. Save, edit and delete each open their own connection, write, then rebind the grid dv1 to
' the table. The command, reader and generator fields are shared scratch state that each handler
' overwrites. Double-clicking a grid row copies ID, Name and Last back into the text boxes for
' editing or deleting.
Imports System.Data.SqlClient
Public Class Form1
    Dim command As SqlCommand
    Dim reader As SqlDataReader
    ''' <summary>
    ''' Scratch counter for the free-value scans; setting it to 0 is what ends each scan loop.
    ''' </summary>
    Dim generator As Integer

    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Dim connection As New SqlConnection(My.Settings.sampleConnectionString)
        connection.Open()
        generator = 1
        ' Tries ID 1, 2, 3, … until a query returns no row, so with IDs 1, 2 and 3 taken txtid
        ' becomes 4. Gaps are reused: with only 1 and 3 taken, it stops at 2.
        While generator > 0
                Dim dsql As SqlDataAdapter = New SqlDataAdapter("select * from tblname where ID='" & generator & "'", connection)
                Dim dtable As DataTable = New DataTable
                dsql.Fill(dtable)


            If dtable.Rows.Count > 0 Then
                generator = generator + 1
                Else

                    txtid.Text = generator
                generator = 0
            End If

        End While

        ' Same scan for rooms, starting at 100: with rooms 100 and 101 taken, txtroom becomes 102.
        generator = 100
        While generator > 0
            Dim dsql As SqlDataAdapter = New SqlDataAdapter("select * from tblname where Room='" & generator & "'", connection)
            Dim dtable As DataTable = New DataTable
            dsql.Fill(dtable)


            If dtable.Rows.Count > 0 Then
                generator = generator + 1
            Else

                txtroom.Text = generator
                generator = 0
            End If

        End While


        command = New SqlCommand("select * from tboffinfo", connection)
        reader = command.ExecuteReader()
        ComboBox1.Items.Clear()
        While reader.Read
            ' Fills the combo from the fourth column of tboffinfo; GetString throws if that column
            ' holds a NULL or a non-string value.
            ComboBox1.Items.Add(reader.GetString(3))
        End While
        connection.Close()



        Dim dsql2 As SqlDataAdapter = New SqlDataAdapter("select * from tboffinfo", connection)
        Dim dtable2 As DataTable = New DataTable
        ' Fill opens the closed connection itself and closes it again, so this query runs even
        ' though the connection was closed just above.
        dsql2.Fill(dtable2)
        dv1.DataSource = dtable2
    End Sub

    Private Sub btnsave_Click(sender As System.Object, e As System.EventArgs) Handles btnsave.Click
        Dim connection As New SqlConnection(My.Settings.sampleConnectionString)
        connection.Open()


        ' The ID check runs before the name check, so a clash on both reports only the ID.
        Dim dsql As SqlDataAdapter = New SqlDataAdapter("select * from tblname where ID=@ID", connection)
        dsql.SelectCommand.Parameters.AddWithValue("@ID", txtid.Text)
        Dim dtable As DataTable = New DataTable
        dsql.Fill(dtable)
        If dtable.Rows.Count > 0 Then
            MsgBox("Data already exist", MsgBoxStyle.Information)

        Else

            Dim dsql4 As SqlDataAdapter = New SqlDataAdapter("select * from tblname where Name=@Name", connection)
            dsql4.SelectCommand.Parameters.AddWithValue("@Name", txtn.Text)
            Dim dtable4 As DataTable = New DataTable
            dsql4.Fill(dtable4)
            If dtable4.Rows.Count > 0 Then
                MsgBox("The name already taken", MsgBoxStyle.Information)

            Else

                Dim dsql1 As SqlCommand = New SqlCommand("insert into tblname(ID,Name,Last,Room)values(@ID,@Name,@Last,@Room)", connection)
                ' ID and Room are sent as NChar while Name and Last are sent as Text.
                dsql1.Parameters.Add(New SqlParameter("@ID", SqlDbType.NChar)).Value = txtid.Text
                dsql1.Parameters.Add(New SqlParameter("@Name", SqlDbType.Text)).Value = txtn.Text
                dsql1.Parameters.Add(New SqlParameter("@Last", SqlDbType.Text)).Value = txtlast.Text
                dsql1.Parameters.Add(New SqlParameter("@Room", SqlDbType.NChar)).Value = txtroom.Text
                dsql1.ExecuteNonQuery()

                ' Recompute the free ID and room after the insert so the form is ready for the next entry.
                generator = 1
                While generator > 0
                    Dim dsql3 As SqlDataAdapter = New SqlDataAdapter("select * from tblname where ID='" & generator & "'", connection)
                    Dim dtable3 As DataTable = New DataTable
                    dsql3.Fill(dtable3)


                    If dtable3.Rows.Count > 0 Then
                        generator = generator + 1
                    Else

                        txtid.Text = generator
                        generator = 0
                    End If

                End While

                generator = 100
                While generator > 0
                    Dim dsql5 As SqlDataAdapter = New SqlDataAdapter("select * from tblname where Room=@Room", connection)
                    dsql5.SelectCommand.Parameters.AddWithValue("@Room", CStr(generator))
                    Dim dtable5 As DataTable = New DataTable
                    dsql5.Fill(dtable5)
                    If dtable5.Rows.Count > 0 Then
                        generator = generator + 1
                    Else
                        txtroom.Text = generator
                        generator = 0
                    End If
                End While

                ' The reader is not closed before the connection is closed below, and Close also
                ' releases it.
                command = New SqlCommand("select * from tboffinfo", connection)
                reader = command.ExecuteReader()
                ComboBox1.Items.Clear()
                While reader.Read
                    ComboBox1.Items.Add(reader.GetString(3))
                End While
                connection.Close()
            End If
         

        End If

        ' Runs on every path, so the grid shows tblname even when the save was refused; on those
        ' paths the connection is still open here.
        Dim dsql2 As SqlDataAdapter = New SqlDataAdapter("select * from tblname", connection)
        Dim dtable2 As DataTable = New DataTable
        dsql2.Fill(dtable2)
        dv1.DataSource = dtable2
        connection.Close()
    End Sub

    Private Sub btndelete_Click(sender As System.Object, e As System.EventArgs) Handles btndelete.Click
        Dim connection As New SqlConnection(My.Settings.sampleConnectionString)
        connection.Open()


        ' Fill executes whatever the adapter's SelectCommand holds, so this delete runs through it
        ' and leaves dtable empty.
        Dim dsql As SqlDataAdapter = New SqlDataAdapter("delete from tblname where ID=@ID", connection)
        dsql.SelectCommand.Parameters.AddWithValue("@ID", txtid.Text)
        Dim dtable As DataTable = New DataTable
        dsql.Fill(dtable)

        ' Only the ID is recomputed after a delete, and it can land on the freed ID or any lower
        ' gap; txtroom keeps its last value.
        generator = 1
        While generator > 0
            Dim dsql3 As SqlDataAdapter = New SqlDataAdapter("select * from tblname where ID='" & generator & "'", connection)
            Dim dtable3 As DataTable = New DataTable
            dsql3.Fill(dtable3)


            If dtable3.Rows.Count > 0 Then
                generator = generator + 1
            Else

                txtid.Text = generator
                generator = 0
            End If

        End While

        Dim dsql2 As SqlDataAdapter = New SqlDataAdapter("select * from tblname", connection)
        Dim dtable2 As DataTable = New DataTable
        dsql2.Fill(dtable2)
        dv1.DataSource = dtable2
        connection.Close()
    End Sub

    Private Sub btnedit_Click(sender As System.Object, e As System.EventArgs) Handles btnedit.Click
        Dim connection As New SqlConnection(My.Settings.sampleConnectionString)
        connection.Open()

        ' Any other row with this name blocks the edit; the row being edited may keep its name.
        Dim dsql As SqlDataAdapter = New SqlDataAdapter("select * from tblname where Name=@Name and ID<>@ID", connection)
        dsql.SelectCommand.Parameters.AddWithValue("@Name", txtn.Text)
        dsql.SelectCommand.Parameters.AddWithValue("@ID", txtid.Text)
        Dim dtable As DataTable = New DataTable
        dsql.Fill(dtable)
        If dtable.Rows.Count > 0 Then
            MsgBox("Name already taken", MsgBoxStyle.Information)
        Else

            ' Only Name and Last change; ID selects the row, and Room is never updated by this
            ' form.
            Dim dsql2 As SqlDataAdapter = New SqlDataAdapter("update tblname set Name=@Name,Last=@Last where ID=@ID", connection)
            dsql2.SelectCommand.Parameters.AddWithValue("@Name", txtn.Text)
            dsql2.SelectCommand.Parameters.AddWithValue("@Last", txtlast.Text)
            dsql2.SelectCommand.Parameters.AddWithValue("@ID", txtid.Text)
            Dim dtable2 As DataTable = New DataTable
            dsql2.Fill(dtable2)


        End If


        Dim dsql3 As SqlDataAdapter = New SqlDataAdapter("select * from tblname", connection)
        Dim dtable3 As DataTable = New DataTable
        dsql3.Fill(dtable3)
        dv1.DataSource = dtable3
        connection.Close()
    End Sub

    Private Sub dv1_MouseDoubleClick(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles dv1.MouseDoubleClick
        ' CurrentRow is Nothing when the grid has no rows, which makes this line throw.
        Dim row As Integer = dv1.CurrentRow.Index
        ' Columns are read by position, so this assumes the bound table lists ID, Name and Last as
        ' its first three columns. Room is not copied, so txtroom keeps the proposed free room.
        txtid.Text = dv1.Item(0, row).Value
        txtn.Text = dv1.Item(1, row).Value
        txtlast.Text = dv1.Item(2, row).Value
    End Sub
End Class
