' Reads, edits and writes INI-style text files held in memory as an ordered list of named
' sections, each owning an ordered list of named keys with string values. Load parses a file line
' by line into that tree, either replacing or merging into what is already held, and Save writes
' the tree back out in the same order. Section and key lookups trim the name and reuse an existing
' entry, so adding a name that already exists returns the stored entry rather than a duplicate.
' Load errors are caught and appended to a dated log file under the application base folder
' instead of being thrown.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.AppDomain
Public Class IniGale
    ''' <summary>
    ''' Kept in insertion order, which is also the order Save writes; names stay unique because
    ''' AddSection reuses matches.
    ''' </summary>
    Private m_sections As New List(Of IniSection)

    Public Function TotalSections() As Integer
        Return Sections.Count
    End Function


    ''' <summary>
    ''' Cleans one raw line before Load classifies it: trims the ends, then deletes every null,
    ''' line-feed, carriage-return and tab character, including ones inside the text, so "key\t=\tv"
    ''' becomes "key=v". Blank lines and lines starting with ', // or -- come back empty, which Load
    ''' treats as skip; # comments are left for Load's own regex.
    ''' </summary>
    Private Function repIni(ByVal sValue As String) As String
        Dim sDestValue As String = sValue.Trim()
        If sValue.Contains(ControlChars.NullChar) Then sDestValue = Replace(sDestValue, ControlChars.NullChar, "")
        If sValue.Contains(ControlChars.Lf) Then sDestValue = Replace(sDestValue, ControlChars.Lf, "")
        If sValue.Contains(ControlChars.Cr) Then sDestValue = Replace(sDestValue, ControlChars.Cr, "")
        If sValue.Contains(ControlChars.Tab) Then sDestValue = Replace(sDestValue, ControlChars.Tab, "")
        If sDestValue.Trim = String.Empty Then Return String.Empty
        If Mid(sDestValue, 1, 1) = "'" Then Return String.Empty
        If Mid(sDestValue, 1, 2) = "//" Then Return String.Empty
        If Mid(sDestValue, 1, 2) = "--" Then Return String.Empty
        Return sDestValue
    End Function

    ''' <summary>
    ''' With bMerge False the held sections are cleared first; with True, headers and keys from the
    ''' file fold into existing ones, and a key already present gets the file's value. Lines before
    ''' the first section header and comment lines are dropped.
    ''' </summary>
    Public Sub Load(ByVal sFileName As String, Optional ByVal bMerge As Boolean = False)
        If Not bMerge Then
            RemoveAllSections()
        End If

        Dim pSection As IniSection = Nothing
        Dim pStream As StreamReader = Nothing
        Dim pCommentRegEx As New Regex("^([\s]*#.*)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Dim pSectionRegEx As New Regex("^[\s]*\[[\s]*([^\[\s].*[^\s\]])[\s]*\][\s]*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        ' Key is the text up to the first space or =, anything else before the first = is ignored,
        ' and the value is everything after it, untrimmed: "name = x" gives key "name" and value "
        ' x", and "my key=v" gives key "my".
        Dim pPropertyRegEx As New Regex("^\s*([^=\s]*)[^=]*=(.*)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        Try

            pStream = New StreamReader(sFileName, System.Text.Encoding.Default)

            While Not pStream.EndOfStream
                Dim sLine As String = pStream.ReadLine()
                'Strip null, line-break and tab characters and skip comment lines
                sLine = repIni(sLine)

                If sLine <> String.Empty Then

                    Dim pMatch As Match = Nothing

                    ' Order matters: comments are tested first, then section headers, so "[a=b]"
                    ' becomes a section rather than a key.
                    If pCommentRegEx.Match(sLine).Success Then
                        pMatch = pCommentRegEx.Match(sLine)
                        Trace.WriteLine(String.Format("Skipping Comment: {0}", pMatch.Groups(0).Value))
                    ElseIf pSectionRegEx.Match(sLine).Success Then
                        pMatch = pSectionRegEx.Match(sLine)
                        Trace.WriteLine(String.Format("Adding section [{0}]", pMatch.Groups(1).Value))
                        pSection = AddSection(pMatch.Groups(1).Value)
                    ElseIf (pPropertyRegEx.Match(sLine).Success AndAlso pSection IsNot Nothing) Then
                        pMatch = pPropertyRegEx.Match(sLine)
                        Trace.WriteLine(String.Format("Adding Key [{0}]=[{1}]", pMatch.Groups(1).Value, pMatch.Groups(2).Value))
                        ' AddKey returns the existing key when the name repeats, so the last value
                        ' for a key within a section wins.
                        pSection.AddKey(pMatch.Groups(1).Value).Value = pMatch.Groups(2).Value
                    ElseIf pSection IsNot Nothing Then
                        Trace.WriteLine(String.Format("Adding Key [{0}]", sLine))
                        pSection.AddKey(sLine)
                    Else
                        Trace.WriteLine(String.Format("Skipping unknown type of data: {0}", sLine))
                    End If
                Else
                    Continue While
                End If

            End While
        Catch ex As Exception
            ' Failures such as a missing file are logged rather than thrown, and any sections read
            ' before the error remain loaded.
            WriteFile(ex.Message)
        Finally
            If pStream IsNot Nothing Then
                pStream.Close()
            End If

        End Try
    End Sub
    ''' <summary>
    ''' Writes one line to ApplicationBase\Log\yyyyMMdd\yyyyMMdd.Log, creating the day's folder if
    ''' needed. Mode "APP" appends; any other mode overwrites the day's file and first writes a
    ''' header line containing the mode. Errors are swallowed so logging never throws to the caller.
    ''' </summary>
    Private Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")

        Dim fileName As String = ""

        Dim sr As StreamWriter = Nothing
        Try
            fileName = AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" + Format(DateTime.Now, "yyyyMMdd") + "\" + Format(DateTime.Now, "yyyyMMdd") + ".Log"
            If Not Directory.Exists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" + Format(DateTime.Now, "yyyyMMdd")) Then  '不存在,就创建
                Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log\" + Format(DateTime.Now, "yyyyMMdd"))
            End If
            If sMode = "APP" Then
                sr = New StreamWriter(fileName, True, Encoding.Default)
            Else
                sr = New StreamWriter(fileName, False, Encoding.Default)
                sr.WriteLine("重写:wcfsendandAcc:" + sMode)
            End If

            sr.WriteLine(sString)


        Catch ex As Exception
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If

        End Try
    End Sub 'WriteFile

    ''' <summary>
    ''' Overwrites the file with section headers and key lines only; comments and blank lines seen
    ''' by Load are not kept. In VB a Nothing string equals String.Empty, so keys with no value and
    ''' keys with an empty value are both written as a bare name.
    ''' </summary>
    Public Sub Save(ByVal sFileName As String)
        Dim pStream As New StreamWriter(sFileName, False, Encoding.Default)
        For Each section As IniSection In Me.Sections
            Trace.WriteLine(String.Format("Writing Section: [{0}]", section.Name))
            pStream.WriteLine(String.Format("[{0}]", section.Name))
            For Each key As IniSection.IniKey In section.Keys
                If key.Value <> String.Empty Then
                    Trace.WriteLine(String.Format("Writing Key: {0}={1}", key.Name, key.Value))
                    pStream.WriteLine(String.Format("{0}={1}", key.Name, key.Value))
                Else
                    Trace.WriteLine(String.Format("Writing Key: {0}", key.Name))
                    pStream.WriteLine(String.Format("{0}", key.Name))
                End If
            Next
        Next
        pStream.Close()
    End Sub

    ''' <summary>
    ''' Exposes the live internal list, not a copy.
    ''' </summary>
    Public ReadOnly Property Sections() As ICollection
        Get
            Return m_sections
        End Get
    End Property

    ''' <summary>
    ''' Trims the name and returns the existing section if one matches, otherwise creates and
    ''' appends it; a Nothing name throws at Trim.
    ''' </summary>
    Public Function AddSection(ByVal sSection As String) As IniSection
        Dim pSection As IniSection = Nothing
        sSection = sSection.Trim()
        pSection = FindSection(sSection)
        If pSection Is Nothing Then
            pSection = New IniSection(Me, sSection)
            m_sections.Add(pSection)
        End If
        Return pSection
    End Function

    ''' <summary>
    ''' Compares the name exactly as given, without trimming, so callers wanting whitespace-tolerant
    ''' lookup use GetSection.
    ''' </summary>
    Public Function FindSection(ByVal sFind As String) As IniSection
        For Each pSection As IniSection In m_sections
            If pSection.Name = sFind Then
                Return pSection
            End If
        Next
        Return Nothing
    End Function

    Public Function RemoveSection(ByVal sSection As String) As Boolean
        sSection = sSection.Trim()
        ' An unknown name yields Nothing, which the overload below turns into False.
        Return RemoveSection(GetSection(sSection))
    End Function

    ''' <summary>
    ''' Returns True for any non-Nothing section; the Boolean from List.Remove is not used, so True
    ''' does not show the section was in this file.
    ''' </summary>
    Public Function RemoveSection(ByVal Section As IniSection) As Boolean
        If (Not Section Is Nothing) Then
            Try
                m_sections.Remove(Section)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
            End Try
        End If
        Return False
    End Function

    Public Function RemoveAllSections() As Boolean
        m_sections.Clear()
        Return (m_sections.Count = 0)
    End Function

    Public Function GetSection(ByVal sSection As String) As IniSection
        sSection = sSection.Trim()
        Return FindSection(sSection)
    End Function

    ''' <summary>
    ''' Returns String.Empty when the section or key is missing, but Nothing when the key exists
    ''' without a value, as bare-name lines from Load do.
    ''' </summary>
    Public Function GetKeyValue(ByVal sSection As String, ByVal sKey As String) As String
        Dim pSection As IniSection = GetSection(sSection)
        If pSection IsNot Nothing Then
            Dim pKey As IniSection.IniKey = pSection.GetKey(sKey)
            If pKey IsNot Nothing Then
                Return pKey.Value
            End If
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Creates the section and key on demand and overwrites any previous value; for example
    ''' SetKeyValue(" db ", "host", "x") on an empty file adds section "db" holding host=x.
    ''' </summary>
    Public Function SetKeyValue(ByVal sSection As String, ByVal sKey As String, ByVal sValue As String) As Boolean
        Dim pSection As IniSection = AddSection(sSection)
        If pSection IsNot Nothing Then
            Dim pKey As IniSection.IniKey = pSection.AddKey(sKey)
            If pKey IsNot Nothing Then
                pKey.Value = sValue
                Return True
            End If
        End If
        Return False
    End Function

    Public Function RemoveKey(ByVal sSection As String, ByVal sKey As String) As Boolean
        Dim pSection As IniSection = GetSection(sSection)
        If pSection IsNot Nothing Then
            Return pSection.RemoveKey(sKey)
        End If
        Return False
    End Function

    ''' <summary>
    ''' One named section; created only through AddSection, which keeps names unique within the
    ''' parent.
    ''' </summary>
    Public Class IniSection
        Private m_pIniFile As IniGale
        Private m_sSection As String
        Private m_keys As New List(Of IniKey)

        Protected Friend Sub New(ByVal parent As IniGale, ByVal sSection As String)
            m_pIniFile = parent
            m_sSection = sSection
        End Sub

        Public ReadOnly Property Keys() As ICollection
            Get
                Return m_keys
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return m_sSection
            End Get
        End Property

        ''' <summary>
        ''' Same find-or-create rule as AddSection: the trimmed name reuses an existing key, which
        ''' keeps its current value.
        ''' </summary>
        Public Function AddKey(ByVal sKey As String) As IniKey
            sKey = sKey.Trim()
            Dim pKey As IniKey = Nothing
            pKey = FindKey(sKey)
            If pKey Is Nothing Then
                pKey = New IniKey(Me, sKey)
                m_keys.Add(pKey)
            End If
            Return pKey
        End Function

        ''' <summary>
        ''' Exact, untrimmed comparison; GetKey trims first.
        ''' </summary>
        Public Function FindKey(ByVal sFind As String) As IniKey
            For Each pKey As IniKey In m_keys
                If pKey.Name = sFind Then
                    Return pKey
                End If
            Next
            Return Nothing
        End Function

        Public Function RemoveKey(ByVal sKey As String) As Boolean
            ' A missing key passes Nothing to the overload, which returns False.
            Return RemoveKey(GetKey(sKey))
        End Function

        ''' <summary>
        ''' As with RemoveSection, True only means a non-Nothing key was passed.
        ''' </summary>
        Public Function RemoveKey(ByVal Key As IniKey) As Boolean
            If Key IsNot Nothing Then
                Try
                    m_keys.Remove(Key)
                    Return True
                Catch ex As Exception
                    Trace.WriteLine(ex.Message)
                End Try
            End If
            Return False
        End Function

        Public Function RemoveAllKeys() As Boolean
            m_keys.Clear()
            Return (m_keys.Count = 0)
        End Function

        Public Function GetKey(ByVal sKey As String) As IniKey
            sKey = sKey.Trim()
            Return FindKey(sKey)
        End Function

        Public Function GetName() As String
            Return m_sSection
        End Function


        ''' <summary>
        ''' One key; Value starts as Nothing until assigned, and Value, SetValue and GetValue all
        ''' read or write the same field.
        ''' </summary>
        Public Class IniKey
            Private m_sKey As String
            Private m_sValue As String
            Private m_section As IniSection

            Protected Friend Sub New(ByVal parent As IniSection, ByVal sKey As String)
                m_section = parent
                m_sKey = sKey
            End Sub

            Public ReadOnly Property Name() As String
                Get
                    Return m_sKey
                End Get
            End Property

            Public Property Value() As String
                Get
                    Return m_sValue
                End Get
                Set(ByVal value As String)
                    m_sValue = value
                End Set
            End Property

            Public Sub SetValue(ByVal sValue As String)
                m_sValue = sValue
            End Sub

            Public Function GetValue() As String
                Return m_sValue
            End Function

            Public Function GetName() As String
                Return m_sKey
            End Function
        End Class
    End Class
End Class
