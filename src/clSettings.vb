' Keeps settings in memory as named sections, each holding a counted array of key/value items, and
' moves them to and from a text file in INI layout. PutItem adds or updates entries and sets the
' dirty flag, GetItem and GetSection read them, and RemoveSection drops a section by shifting
' later ones down. Load and Save act only when the storage method is INI and do nothing for the
' other methods. Load replaces every in-memory section with the file's contents, while Save
' overwrites the file and clears the dirty flag.
Public Partial Class clSettings
    Private IsDirty As Boolean
    Private FileName As String ' used if StorageMethod=INI or XML
    Public Enum eStorageMethod
        INI = 0
        XML = 1
        REGISTRY = 2
    End Enum
    Private mStorageMethod As eStorageMethod

    Public Structure tItem
        Public Key As String
        Public Value As String
    End Structure

    Public Structure tSection
        Public SectionName As String
        ''' <summary>
        ''' Counts the used entries of Item; PutItem keeps Item sized to exactly ItemCount.
        ''' </summary>
        Public ItemCount As Integer
        Public Item() As tItem
    End Structure

    ''' <summary>
    ''' Stays Nothing until the first PutItem; sections keep the order in which they were first
    ''' added.
    ''' </summary>
    Private Section() As tSection

    Sub New(ByVal StorageMethod As eStorageMethod, ByVal FileNameOrRootKey As String)
        mStorageMethod = StorageMethod
        If StorageMethod = eStorageMethod.REGISTRY Then
        Else
            FileName = FileNameOrRootKey
        End If
    End Sub
    Public ReadOnly Property SectionCount As Integer
        Get
            If Section Is Nothing Then
                Return 0
            Else
                Return Section.Length
            End If
        End Get
    End Property

    Public Sub Load()

        If mStorageMethod = eStorageMethod.INI Then
            LoadFromIni()
        Else

        End If
    End Sub

    Public Sub Save()

        If mStorageMethod = eStorageMethod.INI Then
            SaveToIni()
        Else

        End If
    End Sub

    Private Sub SaveToIni()

        ' Passing False truncates the file, so sections removed in memory also vanish from disk;
        ' each section is preceded by a blank line.
        Dim StreamW As New System.IO.StreamWriter(FileName, False)  ' WriteOver the existing file
        If Section IsNot Nothing Then
            Dim s, i As Integer
            For s = 0 To Section.Length - 1
                StreamW.WriteLine()
                StreamW.WriteLine("[" & Section(s).SectionName & "]")
                For i = 0 To Section(s).ItemCount - 1
                    StreamW.WriteLine(Section(s).Item(i).Key & "=" & Section(s).Item(i).Value)
                Next i
            Next s
        End If
        StreamW.Close()
        IsDirty = False
    End Sub

    ''' <summary>
    ''' Reads the file that SaveToIni writes: [SECTION] lines, then KEY=VALUE lines. Blank lines,
    ''' lines starting with ";" and lines without "=" are skipped. A missing file throws.
    ''' </summary>
    Private Sub LoadFromIni()
        Dim Lines() As String = System.IO.File.ReadAllLines(FileName)
        Dim CurrentSection As String = ""
        Dim eq As Integer
        ' Clearing first makes loading replace the current contents rather than merge with them.
        Section = Nothing
        For Each s As String In Lines
            s = s.Trim()
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then
                ' Keys that appear before any header go into a section whose name is empty.
                CurrentSection = s.Substring(1, s.Length - 2)
            ElseIf Not s.StartsWith(";") Then
                eq = s.IndexOf("=")
                ' Requiring eq > 0 skips lines with an empty key; only the first "=" splits, so
                ' "a=b=c" stores key "a" with value "b=c", and a repeated key keeps its last
                ' value.
                If eq > 0 Then PutItem(CurrentSection, s.Substring(0, eq).Trim(), s.Substring(eq + 1).Trim())
            End If
        Next
        ' Reset here because every PutItem call during parsing set the flag.
        IsDirty = False
    End Sub

    Public Function GetItem(ByVal SectionName As String, ByVal Key As String, ByVal DefaultValue As String) As String
        If Section Is Nothing Then
            Return DefaultValue
        End If
        Dim s, i As Integer
        For s = 0 To Section.Length - 1
            ' Only the first section with this name is searched; a missing key there returns the
            ' default without looking further.
            If Section(s).SectionName = SectionName Then
                For i = 0 To Section(s).ItemCount - 1
                    If Section(s).Item(i).Key = Key Then
                        Return Section(s).Item(i).Value
                    End If
                Next i
                Return DefaultValue
            End If
        Next s
        Return DefaultValue
    End Function

    Public Function GetSection(ByVal SectionName As String) As tSection
        If Section Is Nothing Then Return New tSection() With {.ItemCount = 0} ' return empty section
        Dim s As Integer
        For s = 0 To Section.Length - 1
            If Section(s).SectionName = SectionName Then
                Return Section(s)
            End If
        Next s
        ' When sections exist but none matches, this yields a default tSection with ItemCount 0
        ' and Item Nothing, unlike the empty-store case above.
        Return Nothing
    End Function
    Public Sub RemoveSection(ByVal Name As String)

        Dim s As Integer
        Dim Moved As Boolean = False
        If Section Is Nothing Then Exit Sub
        For s = 0 To Section.Length - 1
            If Section(s).SectionName = Name Then Moved = True
            ' Removing B from A,B,C copies C into slot 1 and leaves slot 2 for the ReDim to drop,
            ' giving A,C; only one slot is removed even if the name repeats.
            If Moved AndAlso s < Section.Length - 1 Then Section(s) = Section(s + 1)
        Next s
        If Moved Then
            ReDim Preserve Section(Section.Length - 2)
        End If
    End Sub
    Public Sub PutItem(ByVal SectionName As String, ByVal Key As String, ByVal Value As String)

        Dim s, i As Integer
        ' A zero-length array lets the loop and Section.Length work without a Nothing check.
        If Section Is Nothing Then ReDim Section(-1)
        For s = 0 To Section.Length - 1
            If Section(s).SectionName = SectionName Then
                ' found the right section
                For i = 0 To Section(s).ItemCount - 1
                    If Section(s).Item(i).Key = Key Then
                        ' found an existing record with this key
                        Section(s).Item(i).Value = Value
                        IsDirty = True
                        Exit Sub
                    End If
                Next i
                ' add a new Key/Value record to EXISTING section
                Section(s).ItemCount += 1
                ' The item array grows by one per new key, so adding many keys copies the array
                ' each time.
                ReDim Preserve Section(s).Item(Section(s).ItemCount - 1)

                Section(s).Item(Section(s).ItemCount - 1).Key = Key
                Section(s).Item(Section(s).ItemCount - 1).Value = Value
                IsDirty = True
                Exit Sub
            End If
        Next s
        ' add a new SECTION Name and Key/Value pair

        ReDim Preserve Section(Section.Length)
        ' The ReDim above added one slot; it is filled here as a new section holding a single
        ' item.
        Section(Section.Length - 1).SectionName = SectionName
        Section(Section.Length - 1).ItemCount = 1
        ReDim Section(Section.Length - 1).Item(0)
        Section(Section.Length - 1).Item(0).Key = Key
        Section(Section.Length - 1).Item(0).Value = Value
        IsDirty = True
    End Sub

End Class
