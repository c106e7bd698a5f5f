Imports System.Runtime.InteropServices

''' <summary>
''' One PLU (price look-up) record of the label scale, laid out as the scale driver reads it.
''' </summary>
<StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
Public Structure PLU
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=40)> Public Name As String
    Public LFCode As Integer
    <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=10)> Public Code As String
    Public BarCode As Integer
    Public UnitPrice As Integer
    Public WeightUnit As Integer
    Public Deptment As Integer
    Public Tare As Double
    Public ShlefTime As Integer
    Public PackageType As Integer
    Public PackageWeight As Single
    Public Tolerance As Integer
    Public Message1 As Integer
    Public Reserved As Integer
    Public Reserved1 As Integer
    Public Message2 As Integer
    Public Reserved2 As Integer
    Public MultiLabel As Integer
    Public Rebate As Integer
    Public Account As Integer
End Structure
