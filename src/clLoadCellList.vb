''' <summary>
''' Keeps a list of named load cells with their sensitivities and a list of Center/Tolerance
''' setpoints, read from and written to a "name = value" text file. ReadFromIni sends the
''' "Center/Tol" line to ParseCenterTolStr and every other parsable line to the cell list, then
''' falls back to two default setpoints. WriteToIni writes the same format back, setpoints first.
''' Add, Delete, ChangeSens and IndexOf edit the list by name, and CalcSensitivity derives a
''' sensitivity from two raw readings. The nested clMovingAverage is a fixed-size window of integer
''' readings that reports mean, spread and span.
''' </summary>
Public Class clLoadCellList

    ''' <summary>
    ''' The array runs from oldest to newest value. IsFilled turns true once as many values as there
    ''' are slots have been added.
    ''' </summary>
    Public Class clMovingAverage
        Private mValues() As Integer
        Private mIsFilled As Boolean
        Private FillCount As Integer

        Public Sub New(NumValues As Integer)
            ' NumValues slots, all starting at 0.
            ReDim mValues(NumValues - 1)
            Me.Clear()
            FillCount = 0
            mIsFilled = False
        End Sub

        Public Sub AddValue(Value As Integer)
            Dim i As Integer
            ' Every value moves one slot left and the oldest at index 0 drops out, so each add
            ' costs one pass over the window.
            For i = 0 To mValues.Length - 2
                mValues(i) = mValues(i + 1)
            Next
            mValues(mValues.Length - 1) = Value
            If Not mIsFilled Then
                FillCount += 1
                If FillCount >= mValues.Length Then mIsFilled = True
            End If
        End Sub

        Public ReadOnly Property Average() As Double
            Get
                Dim i As Integer
                Dim s As Double = 0
                For i = 0 To mValues.Length - 1
                    s += mValues(i)
                Next
                ' The sum is always divided by the window length, so before IsFilled the zero
                ' slots count too: three values of 9 in a 4-slot window give 27 / 4 = 6.75.
                Return s / mValues.Length
            End Get
        End Property

        Public ReadOnly Property SumOfAbsDifferences() As Double
            Get
                Dim i As Integer
                Dim s As Double = 0
                Dim ma As Double = Average
                For i = 0 To mValues.Length - 1
                    ' Example: 2, 4 and 6 have mean 4, giving 2 + 0 + 2 = 4.
                    s += Math.Abs(mValues(i) - ma)
                Next
                Return s
            End Get
        End Property

        Public ReadOnly Property MaxMinSpan() As Integer
            Get
                Dim i As Integer
                Dim max As Integer = Integer.MinValue
                Dim min As Integer = Integer.MaxValue
                For i = 0 To mValues.Length - 1
                    If mValues(i) > max Then max = mValues(i)
                    If mValues(i) < min Then min = mValues(i)
                Next
                ' Example: 1, 5 and 3 give 5 - 1 = 4. Before IsFilled the zero slots take part as
                ' well.
                Return max - min
            End Get
        End Property

        Public ReadOnly Property IsFilled As Boolean
            Get
                Return mIsFilled
            End Get
        End Property

        ''' <summary>
        ''' Resets the values and the fill state; the window length is kept.
        ''' </summary>
        Public Sub Clear()
            Dim i As Integer
            For i = 0 To mValues.Length - 1
                mValues(i) = 0
            Next
            FillCount = 0
            mIsFilled = False
        End Sub
    End Class

    Public Structure tLoadCell
        Public Name As String
        Public Sensitivity As Double
    End Structure

    Public Structure tSetpoints
        Public Center As Integer
        Public Tolerance As Integer
    End Structure

    ''' <summary>
    ''' Nothing until the first item is read or added; Count reports 0 in that case.
    ''' </summary>
    Private mItems() As tLoadCell
    Public Setpoints() As tSetpoints

    Default Public ReadOnly Property Item(Index As Integer) As tLoadCell
        Get
            Return mItems(Index)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            If mItems IsNot Nothing Then
                Return mItems.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public Sub ReadFromIni(PathFileName As String)
        Dim ri As System.IO.StreamReader
        Dim nfi As New System.Globalization.NumberFormatInfo
        nfi.NumberDecimalSeparator = "."
        Dim s As String
        Dim sa() As String
        Dim i As Integer
        Dim d As Double
        Try
            ri = New System.IO.StreamReader(PathFileName)
        Catch ex As Exception
            ' A file that cannot be opened leaves both lists unchanged and is not reported.
            Return
        End Try
        i = 0
        Try
            Do
                s = ri.ReadLine()
                If s IsNot Nothing Then
                    sa = s.Split(";"c)
                    'remove a potential comment behind semicolon 
                    sa = sa(0).Split("="c)
                    If sa(0).Length > 0 Then
                        If sa(0).StartsWith("Center/Tol") Then
                            ' An exception here, such as a "Center/Tol" line without "=" or a
                            ' malformed pair, stops reading the whole file through the outer
                            ' Catch. Lines read before it are kept.
                            ParseCenterTolStr(sa(1))
                        Else
                            Try
                                ' A decimal comma is turned into a dot to suit nfi. Lines whose
                                ' value does not parse are skipped by the empty Catch.
                                sa(1) = sa(1).Replace(",", ".")
                                d = Double.Parse(sa(1), nfi)
                                i += 1
                                ' Items are written from index 0 and the array is resized to the
                                ' count read so far, so the first valid line replaces any earlier
                                ' contents. If no line parses, the old items remain.
                                ReDim Preserve mItems(i - 1)
                                mItems(i - 1).Name = sa(0).Trim()
                                mItems(i - 1).Sensitivity = d
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If
            Loop Until s Is Nothing
        Catch ex As Exception
        Finally
            ri.Close()
        End Try
        ' Without a usable Center/Tol line, two setpoints, 50/5 and 75/5, are supplied. Setpoints
        ' from an earlier call are kept if the file has none.
        If Setpoints Is Nothing Then
            ReDim Setpoints(1)
            Setpoints(0).Center = 50
            Setpoints(0).Tolerance = 5
            Setpoints(1).Center = 75
            Setpoints(1).Tolerance = 5
        Else
            If Setpoints.Length = 0 Then
                ReDim Setpoints(1)
                Setpoints(0).Center = 50
                Setpoints(0).Tolerance = 5
                Setpoints(1).Center = 75
                Setpoints(1).Tolerance = 5
            End If
        End If
    End Sub

    Public Sub WriteToIni(PathFileName As String)
        Dim wr As System.IO.StreamWriter
        Dim nfi As New System.Globalization.NumberFormatInfo
        nfi.NumberDecimalSeparator = "."
        Dim i As Integer
        Dim s As String
        ' With no items nothing is written, and an existing file is left as it is.
        If mItems Is Nothing Then Exit Sub
        Try
            wr = New System.IO.StreamWriter(PathFileName, False)
        Catch ex As Exception
            MsgBox("The file " & vbCrLf & PathFileName & vbCrLf & "could not be written.",
                   vbExclamation + vbOKOnly, Nothing)
            Exit Sub
        End Try
        ' The file is closed also when a write fails, e.g. without setpoints.
        Try
            s = ""
            ' Produces for example "Center/Tol = 50/5, 75/5", the form that ParseCenterTolStr
            ' reads back.
            s &= Setpoints(0).Center.ToString & "/" & Setpoints(0).Tolerance.ToString
            For i = 1 To Setpoints.Length - 1
                s &= ", "
                s &= Setpoints(i).Center.ToString & "/" & Setpoints(i).Tolerance.ToString
            Next
            wr.WriteLine("Center/Tol = " & s)
            For i = 0 To mItems.Length - 1
                ' F03 with nfi always writes three decimals with a dot, so 2.5 becomes "2.500".
                wr.WriteLine(mItems(i).Name & " = " & mItems(i).Sensitivity.ToString("F03", nfi))
            Next
        Finally
            wr.Close()
        End Try
    End Sub

    Private Sub ParseCenterTolStr(s As String)
        ' Each comma-separated pair is center/tolerance, and Setpoints is replaced by one entry
        ' per pair. A pair without "/" or with non-numeric parts throws to the caller.
        Dim sa() As String = s.Split(","c)
        Dim sa2() As String
        ReDim Setpoints(sa.Length - 1)
        Dim i As Integer
        For i = 0 To sa.Length - 1
            sa2 = sa(i).Split("/"c)
            Setpoints(i).Center = CInt(sa2(0))
            Setpoints(i).Tolerance = CInt(sa2(1))
        Next
    End Sub

    Public Sub Add(LoadCellName As String, Sensitivity As Double)
        ' Empty names are ignored. Duplicate names are accepted, and IndexOf, Delete and
        ' ChangeSens then act on the first one.
        If LoadCellName = "" Then Exit Sub
        Dim i As Integer
        If mItems Is Nothing Then
            i = 0
            ReDim mItems(i)
        Else
            i = mItems.Length
            ReDim Preserve mItems(i)
        End If
        mItems(i).Name = LoadCellName
        mItems(i).Sensitivity = Sensitivity
    End Sub

    Public Sub Delete(LoadCellName As String)
        Dim i As Integer = IndexOf(LoadCellName)
        If i < 0 Then Exit Sub
        Dim k As Integer
        ' Later items shift down and the last slot is dropped. Removing the only item leaves an
        ' empty array, so Count is 0.
        For k = i To mItems.Length - 2
            mItems(k) = mItems(k + 1)
        Next
        ReDim Preserve mItems(mItems.Length - 2)
    End Sub

    Public Sub ChangeSens(LoadCellName As String, Sensitivity As Double)
        Dim i As Integer = IndexOf(LoadCellName)
        If i < 0 Then Exit Sub
        mItems(i).Sensitivity = Sensitivity
    End Sub

    Public Function IndexOf(ItemName As String) As Integer
        Dim i As Integer
        If mItems Is Nothing Then Return -1
        For i = 0 To mItems.Length - 1
            If mItems(i).Name = ItemName Then Return i
        Next
        Return -1
    End Function

    Public Function CalcSensitivity(RawZero As Integer, RawFixed As Integer, RefFixed As Double) As Double
        ' Raw counts per reference unit: RawZero 1000, RawFixed 5000 and RefFixed 2.0 give 2000.
        ' The division is floating point, so a RefFixed of 0 yields infinity or NaN instead of an
        ' exception.
        Return (RawFixed - RawZero) / RefFixed
    End Function

End Class
