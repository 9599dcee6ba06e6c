Option Strict On
Option Explicit On

Imports System.Text

Public Class clCRC

    ' For small CRC size, you may check an internet from which an CRC generator polynom can be find
    ' DATADICTION 16-bit CRC-polynomial for .w16 files
    ' and IDDYNAMICS Corporation’s USGS file format - CRC16 Specifications

    Private pTable(255) As Integer
    ''' <summary>
    ''' This is the signed Int32 form of &amp;HEDB88320, the value the constructor also sets.
    ''' </summary>
    Private poly As Integer = -306674912

    ' Get or set CRC polynom
    Property CrcPolynom() As Integer
        Get
            Return poly
        End Get
        Set(ByVal Value As Integer)
            poly = Value
            ' The table depends on poly and must be rebuilt after every change.
            CrcInit() ' Must update pTable
        End Set
    End Property

    Public Sub New()
        poly = &HEDB88320
        CrcInit()
    End Sub

    ' Initialize a table of pre-calculated CRC for each byte
    ' For a polynom x^32+x^26+x^23+x^22+x^16+x^12+x^11+x^10+x^8+x^7+x^5+x^4+x^2+x+1 
    ' this CRC is said "of order 32" because the greatest exponent is 32
    ' as found in the “ISO Information processing systems - Data Communication High-Level Data Link Control Procedure 
    ' -- Frame Structure,” IS 3309, ISO, 3rd ed., 1984.
    Private Sub CrcInit()
        Dim CrcVal, i, j As Integer

        For i = 0 To 255
            CrcVal = i
            For j = 0 To 7
                If (CrcVal And 1) <> 0 Then
                    ' Logical shift right 1 bit
                    CrcVal = (CrcVal And &HFFFFFFFE) \ 2
                    CrcVal = CrcVal And &H7FFFFFFF
                    CrcVal = CrcVal Xor poly
                Else
                    CrcVal = CrcVal \ 2
                    ' Logical shift right 1 bit
                    CrcVal = CrcVal And &H7FFFFFFF
                End If
            Next j

            pTable(i) = CrcVal
        Next i
    End Sub

    Public Function CalcCRC32(ByVal Bytes() As Byte) As Integer
        Dim CrcVal, i As Integer

        ' Make CrcVal complemented

        CrcVal = -1 'same as 0xFFFFFFFF

        For i = 0 To Bytes.Length - 1
            ' Logical shift right 8 bits
            CrcVal = (((CrcVal And &HFFFFFF00) \ &H100) And &HFFFFFF) Xor pTable(CInt(Bytes(i) Xor (CrcVal And &HFF)))
        Next i

        ' For an empty array this returns Not -1, which is 0.
        Return Not CrcVal
    End Function

    Public Function CalcCRC32(ByVal s As String) As Integer
        Dim Bytes() As Byte
        ' UnicodeEncoding gives UTF-16 little-endian bytes without a BOM, so "A" hashes the bytes
        ' 41 00. The result differs from a CRC over UTF-8 text.
        Dim eng As New UnicodeEncoding()
        Bytes = eng.GetBytes(s)
        Return CalcCRC32(Bytes)
    End Function

End Class
