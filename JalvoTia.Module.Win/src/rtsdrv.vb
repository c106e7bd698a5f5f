Imports System.Runtime.InteropServices

''' <summary>
''' The label scale's driver library.
''' </summary>
Public Class rtsdrv
    ''' <summary>
    ''' Connects to the scale at the address; a negative result is a failure.
    ''' </summary>
    <DllImport("rtsdrv.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function rtscaleConnectEx(user As String, cfgFile As String, ipAddr As String) As Integer
    End Function

    ''' <summary>
    ''' Writes the driver's string form of the records into the builder; 0 on success.
    ''' </summary>
    <DllImport("rtsdrv.dll", CharSet:=CharSet.Ansi)>
    Public Shared Function rtscalePLUToStr(<[In]> plus As PLU(), sb As System.Text.StringBuilder) As Integer
    End Function
End Class
