''' <summary>
''' Summary description for Class FlashHeader.
''' </summary>
<Serializable()> _
Public Class FlashHeader
    ''' <summary>
    ''' Raw header, one character per byte via Encoding.Default; the constructor reads it by 1-based
    ''' position with Mid and Asc.
    ''' </summary>
    Private header As String
    ''' <summary>
    ''' Bytes 9 to 17 as 72 '0'/'1' characters, with the highest bit of each byte first.
    ''' </summary>
    Private RECTdata As String
    Private nBits As String
    Private mversion As String
    Private mfilelen As String
    Private mxMin As String
    Private mxMax As String
    Private myMin As String
    Private myMax As String
    Private mheight As String
    Private mwidth As String
    Private mframerate As String
    Private mframecount As String

    Private Function ReadHeader(ByVal filename As String) As String
        ' New Byte(42) has upper bound 42, so it holds 43 bytes; only 42 are read, so the last
        ' character of the header is always a zero character.
        Dim sBytes As Byte() = New Byte(42) {}
        sBytes = New Byte(42) {}

        Try
            Dim instream As System.IO.Stream
            instream = Jallavik.Storage.StorageClient.Context.File.DownloadStream(filename)
            ' A single Read may return fewer bytes than asked for, so Read is repeated until 42
            ' bytes arrive or the stream ends. Bytes that are not filled stay zero.
            Try
                Dim total As Integer = 0
                Dim n As Integer
                Do
                    n = instream.Read(sBytes, total, 42 - total)
                    total += n
                Loop While n > 0 AndAlso total < 42
            Finally
                instream.Close()
            End Try
        Catch ex As Exception
            ' Download or read failures reach the caller, so construction fails instead of keeping
            ' a partial header.
            Throw ex
        End Try

        Return System.Text.Encoding.Default.GetString(sBytes)
    End Function

    ''' <summary>
    ''' Collects bits lowest first with Mod 2 and integer division, pads with zeros to OutLenStr
    ''' characters, then reverses: 5 with 8 goes '101', '10100000', then '00000101'; 0 gives eight
    ''' zeros.
    ''' </summary>
    Private Function ToBin(ByVal inNumber As Integer, ByVal OutLenStr As String) As Object
        Dim retStr As String = ""

        While inNumber >= 1
            retStr = retStr & CStr(inNumber Mod 2)
            inNumber \= 2
        End While

        retStr = retStr & RepeatString(CInt(CDbl(OutLenStr) - Len(retStr)), "0")

        ToBin = StrReverse(retStr)
    End Function


    Public Function RepeatString(ByVal intCount As Integer, ByVal strInput As String) As String
        '
        ' Purpose:     Repeats a string a given number of times.
        'Inputs:      intCount = number of times to repeat;  strInput = string
        Dim strWorkArray() As String

        ' intCount+1 empty elements joined by strInput yield intCount copies: 3 and '0' give
        ' '000', and 0 gives ''.
        ReDim strWorkArray(intCount)
        RepeatString = Join(strWorkArray, strInput)

        Erase strWorkArray

    End Function

    ''' <summary>
    ''' Reverses so the lowest bit is first, then sums each digit times place values 1, 2, 4 and so
    ''' on; '00101' gives 5, '' gives 0, and every field is read as unsigned.
    ''' </summary>
    Private Function Bin2Decimal(ByVal inBin As Object) As Double
        Dim outDecimal As Double
        Dim I As Integer
        Dim PlaceVal As Double

        inBin = StrReverse(inBin)
        PlaceVal = 0

        For I = 1 To Len(inBin)
            If I = 1 Then
                PlaceVal = 1
            Else
                PlaceVal *= 2
            End If

            outDecimal = outDecimal + CDbl(Mid(inBin, I, 1)) * PlaceVal
        Next I

        Return outDecimal
    End Function

    Public Sub New(ByVal fileName As String)

        header = ReadHeader(fileName)
        mversion = Asc(Mid(header, 4, 1))

        ' Bytes 5 to 8 form a low-byte-first number: bytes 16, 39, 0, 0 give 16 + 39*256 = 10000.
        mfilelen = Asc(Mid(header, 5, 1))
        mfilelen = CStr(CDbl(mfilelen) + (Asc(Mid(header, 6, 1)) * 256))
        mfilelen = CStr(CDbl(mfilelen) + (Asc(Mid(header, 7, 1)) * 256 * 256))
        mfilelen = CStr(CDbl(mfilelen) + (Asc(Mid(header, 8, 1)) * 256 * 256 * 256))


        RECTdata = CStr(ToBin(Asc(Mid(header, 9, 1)), 8))
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 10, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 11, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 12, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 13, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 14, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 15, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 16, 1)), 8)
        RECTdata = RECTdata & ToBin(Asc(Mid(header, 17, 1)), 8)

        ' The first 5 bits set the width of the next four fields; a width of 15 puts them at bits
        ' 6-20, 21-35, 36-50 and 51-65. Past width 16 they run beyond the 72 bits, and Mid then
        ' returns a shorter or empty string.
        nBits = Mid(RECTdata, 1, 5)
        nBits = CStr(Bin2Decimal(nBits))

        mxMin = CStr(Bin2Decimal((Mid(RECTdata, 6, CInt(nBits)))))
        mxMax = CStr(Bin2Decimal(Mid(RECTdata, 6 + CDbl(nBits) * 1, CInt(nBits))))
        myMin = CStr(Bin2Decimal(Mid(RECTdata, 6 + CDbl(nBits) * 2, CInt(nBits))))
        myMax = CStr(Bin2Decimal(Mid(RECTdata, 6 + CDbl(nBits) * 3, CInt(nBits))))


        mheight = CStr((CDbl(myMax) - CDbl(myMin)) / 20)
        mwidth = CStr((CDbl(mxMax) - CDbl(mxMin)) / 20)
        ' Positions 18 to 20 are fixed whatever nBits is: byte 18 alone is the frame rate, and
        ' bytes 19 and 20 are the frame count, low byte first.
        mframerate = Asc(Mid(header, 18, 1))
        mframecount = Asc(Mid(header, 19, 1))
        mframecount = CStr(CDbl(mframecount) + (Asc(Mid(header, 20, 1)) * 256))
    End Sub

    Public ReadOnly Property Height() As String
        Get
            Return mheight
        End Get
    End Property
    Public ReadOnly Property Width() As String
        Get
            Return mwidth
        End Get
    End Property

End Class
