Option Strict On
Option Explicit On 
Imports System.IO
Public Class f_INI
    'VERSIONE 1.0.1.0 06/03/2008
    ' INI File Manager for VB.Net
    Dim mFileName As String = ""
    ''' <summary>
    ''' Each section is a DataTable holding a single row. Each key is a column of that row.
    ''' </summary>
    Dim mData As DataSet
    Sub About()
        aboutFunctions("INI FUNCTIONS Ver.1.0.1.0", 1995)
    End Sub
    Sub New(ByVal FileINI As String)
        FileName = FileINI
    End Sub
    Sub New()
    End Sub
    Function read1(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Return read(Section, Key, DefaultValue)
    End Function
    Function read2(ByVal FileINI As String, ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Return read(FileINI, Section, Key, DefaultValue)
    End Function
    Function SectionNames() As ArrayList
        Return SectionList()
    End Function
    Sub write1(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        write(Section, Key, Value)
    End Sub
    Sub write2(ByVal FileINI As String, ByVal Section As String, ByVal Key As String, ByVal Value As String)
        write(FileINI, Section, Key, Value)
    End Sub
    Sub DeleteSection1(ByVal Section As String)
        DeleteSection(Section)
    End Sub
    Sub DeleteSection2(ByVal FileINI As String, ByVal Section As String)
        DeleteSection(FileINI, Section)
    End Sub
    Public Property FileName() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            ' A name that differs only by surrounding spaces does not reload, but a different name
            ' is stored untrimmed. Any change rebuilds the DataSet from disk and discards unsaved
            ' in-memory changes.
            If Value.Trim <> mFileName Then
                mFileName = Value
                Populate()
            End If
        End Set
    End Property
    Public ReadOnly Property DataSet() As DataSet
        Get
            Return mData
        End Get
    End Property
    Private Function read(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Return GetValue(Section, Key, DefaultValue)
    End Function
    Private Function read(ByVal FileINI As String, ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        ' Switching files reloads the data first, so the read sees only the new file's contents.
        FileName = FileINI
        Return read1(Section, Key, DefaultValue)
    End Function
    Private Function SectionList() As ArrayList
        Dim List As New ArrayList
        For Each Table As DataTable In mData.Tables
            List.Add(Table.TableName)
        Next
        Return List
    End Function
    Private Sub write(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        SetValue(Section, Key, Value)
        Save()
    End Sub
    Private Sub write(ByVal FileINI As String, ByVal Section As String, ByVal Key As String, ByVal Value As String)
        FileName = FileINI
        write1(Section, Key, Value)
    End Sub
    Private Sub DeleteSection(ByVal Section As String)
        ' A missing section is a no-op and does not rewrite the file.
        If mData.Tables(Section) Is Nothing Then Exit Sub
        mData.Tables.Remove(Section)
        Save()
    End Sub
    Private Sub DeleteSection(ByVal FileINI As String, ByVal Section As String)
        FileName = FileINI
        DeleteSection(Section)
    End Sub
    Private Function GetValue(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        Try
            ' Any failure returns the default: a missing section, a missing key, or a table with
            ' no row. A column with no stored value reads back as "".
            Return mData.Tables(Section).Rows(0)(Key).ToString
        Catch
            Return DefaultValue
        End Try
    End Function
    Private Sub SetValue(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        If mData.Tables(Section) Is Nothing Then
            ' Create new section table
            mData.Tables.Add(Section)
            ' Add key column first
            mData.Tables(Section).Columns.Add(Key)
            ' Create new row of data and add value
            Dim Row As DataRow = mData.Tables(Section).NewRow
            Row(Key) = Value
            ' Add row to data table
            mData.Tables(Section).Rows.Add(Row)
        Else
            ' Add column if it doesn't exist
            If mData.Tables(Section).Columns(Key) Is Nothing Then
                mData.Tables(Section).Columns.Add(Key)
            End If
            ' Make the change
            mData.Tables(Section).Rows(0)(Key) = Value
        End If
    End Sub
    Private Sub Populate()
        Dim sr As StreamReader
        Dim Section As String
        mData = New DataSet

        ' Get name of dataset from FileName
        Dim fi As New FileInfo(mFileName)
        ' This drops the extension from the file name, so "app.ini" gives "app".
        mData.DataSetName = fi.Name.Remove(fi.Name.IndexOf(fi.Extension), fi.Extension.Length)

        If fi.Exists Then
            ' Open file for reading
            sr = New StreamReader(mFileName)
            Try
                ' Create DataRow object
                Dim Row As DataRow
                ' Read first line
                Dim Buffer As String = sr.ReadLine()
                Dim InRow As Boolean = False

                ' Create section table -- all sections will be contained in one DataSet object
                Dim DT As DataTable
                ' InSection is True before the first section header and for a section header already
                ' seen earlier in the file. Key lines there are skipped.
                Dim InSection As Boolean = True

                ' Read through the file
                While Buffer IsNot Nothing
                    ' Trim any leading or trailing whitespace from buffer
                    Buffer = Buffer.Trim()
                    ' Blank lines and lines starting with ";" are ignored and are not kept on save.
                    If Buffer <> "" And Not Buffer.StartsWith(";") Then
                        If Buffer.StartsWith("[") And Buffer.EndsWith("]") Then
                            ' New section name -- create new table with section name
                            If InRow Then
                                DT.Rows.Add(Row)
                            End If
                            ' This strips every leading "[" and trailing "]", so "[[a]]" gives "a".
                            Section = Buffer.TrimStart("["c).TrimEnd("]"c)
                            InSection = True
                            ' Retrieve data table if already existing
                            DT = mData.Tables(Section)
                            If DT Is Nothing Then
                                ' Otherwise create new table with section name
                                DT = New DataTable(Section)
                                mData.Tables.Add(DT)
                                ' A row is created only with a new table. InRow marks that it must
                                ' still be added, even with no keys, so that a write finds it.
                                Row = DT.NewRow()
                                InSection = False
                            End If
                            InRow = Not InSection
                        Else
                            ' Add key and value to current table
                            If Not InSection Then
                                ' Only the first "=" splits the line, so a value may hold "=". The
                                ' spaces around it are dropped. A line with no "=" stores "".
                                Dim Values() As String = Buffer.Split(New Char() {"="c}, 2)
                                Values(0) = Values(0).Trim()
                                ' Do we already have a column with this key
                                If DT.Columns(Values(0)) Is Nothing Then ' No, add this column
                                    DT.Columns.Add(Values(0))

                                    If Values.Length = 2 Then
                                        Row(Values(0)) = Values(1).Trim()
                                    Else
                                        Row(Values(0)) = ""
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Read next line in file
                    Buffer = sr.ReadLine()
                End While

                ' Save last row, if any
                If InRow Then
                    DT.Rows.Add(Row)
                End If
            Finally
                ' Close file, also after an error
                sr.Close()
            End Try
        End If
    End Sub
    Private Sub Save()
        Dim DT As DataTable
        Dim Col As DataColumn
        If File.Exists(mFileName) Then
            ' The whole file is rewritten from the DataSet, so the original line order and
            ' comments are lost.
            File.Delete(mFileName)
        End If
        Dim sw As StreamWriter = File.CreateText(mFileName)
        Try
            ' Iterate through all DataTables
            For Each DT In mData.Tables
                sw.WriteLine("[" & DT.TableName & "]")
                ' Iterate through each column and write name and value
                For Each Col In DT.Columns
                    Dim Value As String = DT.Rows(0)(Col).ToString
                    sw.WriteLine(Col.ColumnName & "=" & Value)
                Next
                ' A blank line separates sections.
                sw.WriteLine("")
            Next
        Finally
            ' The writer is closed also after an error
            sw.Close()
        End Try
    End Sub
    Private Sub aboutFunctions(ByVal libraryName As String, ByVal start As Integer)
        Dim vers As String = libraryName & Chr(10)
        Dim anniLavoro As String
        If start = 2008 Then
            If Year(Date.Now) <> 2008 Then
                anniLavoro = "2008" & "-" & Year(Date.Now)
                vers = vers & "© " & anniLavoro & " by Paolo Bianchi" & Chr(10)
            Else
                vers = vers & "© " & "2008" & " by Paolo Bianchi" & Chr(10)
            End If
        Else
            ' For any start year other than 2008, the range runs up to the current year.
            vers = vers & "© " & start & "-" & Year(Date.Now) & " by Paolo Bianchi" & Chr(10)
        End If
        vers = vers & "info@devtools.example" & Chr(10)
        vers = vers & "http://www.devtools.example/"
        MsgBox(vers, MsgBoxStyle.OkOnly, "renmenia functions library")
    End Sub
End Class
