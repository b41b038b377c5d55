' Reads and writes INI-style text files made of bracketed section headers and key=value lines.
' CreateFile opens a writer and writes an "Ini file details" section with product and version.
' AddChapter and AddKeyString or AddKeyInt then fill the file, and FinishCreateFile closes it; the
' Add calls return False unless that writer is open. Reading needs a successful OpenFile first,
' because it stores the path that every lookup reopens. GetKeyString scans the file from the top
' on each call, and the typed getters parse the text it returns.
Option Strict On
Option Explicit On 
Imports System.IO

Public Class ClIniFileIo
    ''' <summary>
    ''' Path stored by OpenFile; each read opens a fresh StreamReader on it.
    ''' </summary>
    Dim m_ini_file_path As String
    ''' <summary>
    ''' Reassigned by each lookup and closed on every return path of that lookup.
    ''' </summary>
    Private m_ini_file As StreamReader
    Private m_ini_write_file As StreamWriter
    ''' <summary>
    ''' Guards the Add methods and stops CreateFile from replacing a writer that is still open.
    ''' </summary>
    Private m_ini_write_file_open As Boolean = False
    Public Function OpenFile(ByVal i_file As String, _
                             Optional ByVal i_product As String = vbNullString, _
                             Optional ByVal i_version As String = vbNullString) As Boolean
        ' A missing file returns False and leaves any earlier path in place.
        If IO.File.Exists(i_file) Then
            m_ini_file_path = i_file
        Else
            Return False
        End If
        ' The product and version are checked only when a product is given, the version only when
        ' one is given too; each check reopens the file through GetKeyString.
        If Not i_product Is vbNullString Then
            ' Case-sensitive comparison against the stored value after its outer spaces are
            ' trimmed, so "Tool" does not match "tool".
            If Not i_product.Equals(GetKeyString("Ini file details", "product")) Then Return False
            If Not i_version Is vbNullString AndAlso Not i_version.Equals(GetKeyString("Ini file details", "ini version")) Then Return False
        End If
        Return True
    End Function

    Public Function CreateFile(ByVal i_file As String, _
                               ByVal i_product As String, _
                               ByVal i_version As String) As Boolean
        If m_ini_write_file_open Then Return False
        m_ini_write_file = New StreamWriter(i_file)
        If m_ini_write_file Is Nothing Then Return False
        m_ini_write_file_open = True
        AddChapter("Ini file details")
        AddKeyString("product", i_product)
        AddKeyString("ini version", i_version)
        Return True
    End Function
    ''' <summary>
    ''' Closing the StreamWriter flushes the written lines and clears the flag, so CreateFile can be
    ''' called again.
    ''' </summary>
    Public Function FinishCreateFile() As Boolean
        m_ini_write_file.Close()
        m_ini_write_file_open = False
        Return True
    End Function

    Public Function AddChapter(ByRef i_chapter_name As String) As Boolean
        If Not m_ini_write_file_open Then Return False
        ' Readers find this header by the text between the first "[" and the first "]", in any
        ' case.
        m_ini_write_file.WriteLine("[" & i_chapter_name & "]")
        Return True
    End Function
    Public Function AddKeyString(ByRef i_key_name As String, ByRef i_key_value As String) As Boolean
        If Not m_ini_write_file_open Then Return False
        ' Written as is: readers split at the first "=" and treat any line containing "[" as a
        ' header, so such characters do not round-trip.
        m_ini_write_file.WriteLine(i_key_name & "=" & i_key_value)
        Return True
    End Function
    Public Function AddKeyInt(ByRef i_key_name As String, ByRef i_key_value As Integer) As Boolean
        Return AddKeyString(i_key_name, i_key_value.ToString)
    End Function
    ''' <summary>
    ''' Builds the value by shifting left one hex digit per character. For example, "1F" gives
    ''' 0*16+1 = 1, then 1*16+15 = 31. A missing value returns 0.
    ''' </summary>
    Public Function GetHexValue(ByVal i_section As String, _
                                ByVal i_key As String) As Integer
        Dim Hex_value As Integer = 0
        Dim i As Integer
        Dim result As String
        Dim [char] As String
        result = Me.get_key(i_section, i_key)
        If result Is Nothing Then
            Return 0
        End If
        For i = 0 To result.Length - 1
            Hex_value = Hex_value * 16
            [char] = result.Substring(i, 1)
            ' Only digits and uppercase A-F are accepted; a lowercase letter or a "0x" prefix
            ' makes the whole result 0, the same as a stored 0.
            Select Case [char]
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    Hex_value = Hex_value + CInt(Val([char]))
                Case "A"
                    Hex_value = Hex_value + 10
                Case "B"
                    Hex_value = Hex_value + 11
                Case "C"
                    Hex_value = Hex_value + 12
                Case "D"
                    Hex_value = Hex_value + 13
                Case "E"
                    Hex_value = Hex_value + 14
                Case "F"
                    Hex_value = Hex_value + 15
                Case Else
                    Return 0
            End Select
        Next i
        Return Hex_value
    End Function

    Public Function GetKeyInt(ByVal i_section As String, _
                              ByVal i_key As String) As Integer
        ' CInt rounds to the nearest whole number, with ties to even, so "2.5" gives 2 and "3.5"
        ' gives 4.
        Dim result As Double = GetKeyNumeric(i_section, i_key)
        Return CInt(result)
    End Function

    ''' <summary>
    ''' Integer digits accumulate by times ten; after the separator, each digit is scaled by a
    ''' shrinking div. For example, "3.25" gives 3, then 3+2*0.1 = 3.2, then 3.2+5*0.01 = 3.25.
    ''' </summary>
    Public Function GetKeyNumeric(ByVal i_section As String, _
                                  ByVal i_key As String) As Double
        Dim i As Integer
        Dim result As String
        Dim [char] As String
        Dim ResultNum As Double = 0
        Dim div As Double = 0.1
        Dim pointflag As Boolean
        result = Me.get_key(i_section, i_key)
        If result Is Nothing Then
            Return 0
        End If
        For i = 0 To result.Length - 1
            [char] = result.Substring(i, 1)
            Select Case [char]
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    If pointflag = False Then
                        ResultNum = ResultNum * 10
                        ResultNum = ResultNum + Val([char])
                    Else
                        ResultNum = ResultNum + Val([char]) * div
                        div = div / 10
                    End If
                ' Either a comma or a period is the decimal separator; a second separator returns
                ' 0.
                Case ",", "."
                    If pointflag = True Then
                        Return 0
                    End If
                    pointflag = True
                ' A minus sign, exponent or inner space also returns 0, so negative numbers cannot
                ' be read.
                Case Else
                    Return 0
            End Select
        Next i
        Return ResultNum
    End Function

    Public Function GetKeyBool(ByVal i_section As String, _
                               ByVal i_key As String) As Boolean
        Dim result As String
        result = Me.get_key(i_section, i_key)
        If result Is Nothing Then
            Return False
        End If
        ' Spaces are removed and the text is upper-cased first, so " True " and "t r u e" both
        ' count as TRUE.
        result = result.Replace(" ", "")
        result = result.ToUpper()
        If result.Equals("TRUE") Then
            Return True
        End If
        If result.Equals("FALSE") Then
            Return False
        End If
    End Function


    Public Function get_key(ByVal i_section As String, _
                            ByVal i_key As String) As String
        ' this is legacy (functionality). Use getKeyString instead
        Return GetKeyString(i_section, i_key)
    End Function

    Public Function GetKeyString(ByVal i_section As String, _
                                 ByVal i_key As String) As String
        Dim str As String
        Dim eq_char_ind As Integer
        Dim value_str As String
        Dim section_end_index As Integer
        Dim section_len As Integer
        Dim section_name As String
        Dim tmp_str As String
        Dim section_begin_index As Integer
        ' Section and key match case-insensitively, while the returned value keeps its original
        ' case.
        i_section = i_section.ToUpper
        i_key = i_key.ToUpper
        Me.m_ini_file = New StreamReader(Me.m_ini_file_path)
        While Me.m_ini_file.Peek <> -1
            str = Me.m_ini_file.ReadLine()
            str = str.ToUpper()
            ' A line counts as a header if it holds "[" anywhere with a "]" after it; the name is the
            ' text between the first "[" and the first "]", compared in upper case.
            section_begin_index = str.IndexOf("[")
            If section_begin_index <> -1 AndAlso str.IndexOf("]") > section_begin_index Then
                section_begin_index = section_begin_index + 1
                section_end_index = str.IndexOf("]")
                section_len = section_end_index - section_begin_index
                section_name = str.Substring(section_begin_index, section_len)
                If section_name.Equals(i_section) Then
                    Exit While
                End If
            End If
        End While
        ' Peek at -1 covers two cases: the section was never found, or its header was the last
        ' line. Both return Nothing.
        If Me.m_ini_file.Peek = -1 Then
            Me.m_ini_file.Close()
            Return Nothing
        End If
        While Me.m_ini_file.Peek <> -1
            str = Me.m_ini_file.ReadLine()
            section_begin_index = str.IndexOf("[")
            ' Any line containing "[", even inside a value, ends the search, so the key must come
            ' before the next such line.
            If section_begin_index <> -1 Then
                Me.m_ini_file.Close()
                Return Nothing
            End If
            tmp_str = str.ToUpper()
            eq_char_ind = tmp_str.IndexOf("=")
            If eq_char_ind >= 0 Then
                ' Only spaces are trimmed from the key, so tabs remain part of it. The first "="
                ' splits the line: "a=b=c" gives key A and value "b=c".
                If tmp_str.Substring(0, eq_char_ind).Trim(New Char() {" "c}).Equals(i_key) Then
                    value_str = str.Substring(eq_char_ind + 1)
                    Me.m_ini_file.Close()
                    ' An empty value returns Nothing, the same as a missing key, which the typed
                    ' getters turn into 0 or False.
                    If value_str = "" Then
                        Return Nothing
                    End If
                    ' Outer spaces are stripped, so "product =  Tool " yields "Tool".
                    Return value_str.TrimStart(New Char() {" "c}).TrimEnd(New Char() {" "c})
                End If
            End If
        End While
        Me.m_ini_file.Close()
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds the header the same way GetKeyString does, then looks past blank lines at the next
    ''' line.
    ''' </summary>
    Public Function SectionExists(ByVal i_section As String, _
                                  ByVal i_ignore_empty_section As Boolean) As Boolean
        Dim str As String
        Dim ChapterFound As Boolean = False
        Dim section_end_index As Integer
        Dim section_len As Integer
        Dim section_name As String
        Dim SectionEmpty As Boolean = False
        Dim section_begin_index As Integer


        i_section = i_section.ToUpper()
        Me.m_ini_file = New StreamReader(Me.m_ini_file_path)
        While Me.m_ini_file.Peek <> -1
            str = Me.m_ini_file.ReadLine()
            str = str.ToUpper()
            section_begin_index = str.IndexOf("[")
            If section_begin_index <> -1 AndAlso str.IndexOf("]") > section_begin_index Then
                section_begin_index = section_begin_index + 1
                section_end_index = str.IndexOf("]")
                section_len = section_end_index - section_begin_index
                section_name = str.Substring(section_begin_index, section_len)
                If section_name.Equals(i_section) Then
                    ChapterFound = True
                    Exit While
                End If
            End If
        End While
        If ChapterFound = True Then
            While Me.m_ini_file.Peek <> -1
                str = Me.m_ini_file.ReadLine()
                section_begin_index = str.IndexOf("[")
                If section_begin_index <> -1 Then
                    SectionEmpty = False
                    Exit While
                Else
                    ' Only truly empty lines are skipped; a line of spaces counts as content.
                    If Not str.Equals("") Then
                        SectionEmpty = True
                        Exit While
                    End If
                End If
            End While
        End If

        Me.m_ini_file.Close()
        If ChapterFound = False Then
            Return False
        Else
            ' When i_ignore_empty_section is False, any matching header gives True. When it is
            ' True, the result is True only if a non-blank, header-free line follows the header
            ' before the next "[" line or the end of the file.
            If i_ignore_empty_section = False Then
                Return True
            Else
                If SectionEmpty = True Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
End Class
