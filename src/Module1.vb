''' <summary>
''' Passes twelve command-line arguments, in order, to a native routine in PDFLock.dll and prints
''' that routine's integer result to the console.
''' </summary>
Module Module1

    ''' <summary>
    ''' The first four parameters are strings passed by reference; the other eight are passed by
    ''' value as integers, so argument position alone decides which native parameter receives each
    ''' value.
    ''' </summary>
    Public Declare Function SetPDFlocked Lib "PDFLock.dll" Alias "SetPDFlocked" (ByRef FileName As String, _
                                                                                 ByRef mp As String, _
                                                                                 ByRef up As String, _
                                                                                 ByRef enc As String, _
                                                                                 ByVal print As Integer, _
                                                                                 ByVal copy As Integer, _
                                                                                 ByVal change As Integer, _
                                                                                 ByVal fill As Integer, _
                                                                                 ByVal comm As Integer, _
                                                                                 ByVal cont As Integer, _
                                                                                 ByVal doca As Integer, _
                                                                                 ByVal prlow As Integer) As Integer

    Sub Main(args As String())
        ' Arguments 4 to 11 arrive as strings and are implicitly converted to Integer, so
        ' non-numeric text throws InvalidCastException, and fewer than twelve arguments throws
        ' IndexOutOfRangeException before the native call runs.
        Console.WriteLine(SetPDFlocked(args(0), args(1), args(2), args(3), args(4), args(5), args(6), args(7), args(8), args(9), args(10), args(11)))
    End Sub

End Module
