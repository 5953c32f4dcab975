Option Explicit On 
Option Strict On
Imports System.Math
Imports SteribarDecoder
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels

''' <summary>
''' Minimal decoder callback for the zoom view. It passes on each decoded code and ignores every
''' other value. It keeps no grid, no count and no timeout.
''' </summary>
Public Class cCallbackZoom
    Implements SteribarDecoder.ISteribarDecoderCallback3

    ''' <summary>
    ''' Raised once per SetCode call from the decoder, with the text exactly as received.
    ''' </summary>
    Event GotCode(ByVal sCode As String)


    ''' <summary>
    ''' These Subs have no Implements clause. The decoder reaches this class only through the
    ''' interface members further down.
    ''' </summary>
    Sub SetCode(ByVal bstrCode As String)

    End Sub

    ''' <summary>
    ''' Like the other Subs in this group, this is public but has no Implements clause, so it runs
    ''' only when code holding a cCallbackZoom reference calls it directly, and then it does
    ''' nothing.
    ''' </summary>
    Sub SetCodeDimension(ByVal iX As Integer, ByVal iY As Integer)

    End Sub

    ''' <summary>
    ''' The corner coordinates are dropped, so nothing in this class can place a code within the
    ''' image.
    ''' </summary>
    Sub SetCodeRectangle(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer, ByVal iX3 As Integer, ByVal iY3 As Integer, ByVal iX4 As Integer, ByVal iY4 As Integer)

    End Sub

    Sub SetCodeSubType(ByVal iSubType As Integer)

    End Sub

    ''' <summary>
    ''' The type is not checked, so GotCode does not depend on which code type the decoder reports.
    ''' </summary>
    Sub SetCodeType(ByVal iType As Integer)

    End Sub

    Sub SetDecodingTime(ByVal iTime As Integer)

    End Sub

    Sub SetGridPosition(ByVal iX As Integer, ByVal iY As Integer)

    End Sub

    ''' <summary>
    ''' The frame number and per-frame count are discarded. Unlike cCallback, this class never
    ''' decides when a scan is complete.
    ''' </summary>
    Sub SetNumOfCodes(ByVal iFramenumber As Integer, ByVal iNumOfCodes As Integer)

    End Sub

    Sub SetNumOfReedSolomons(ByVal iNumOfReedSolomons As Integer)

    End Sub

    Sub SetPatternQuality(ByVal iQuality As Integer)

    End Sub

    Sub SetRejectionReason(ByVal iRejectionReason As Integer)

    End Sub

    ''' <summary>
    ''' The pass or fail flag is not stored, so it cannot hold back a GotCode event.
    ''' </summary>
    Sub SetResult(ByVal bResult As Boolean)

    End Sub

    Sub SetAxialNonUniformity(ByVal dNonUniformity As Double)

    End Sub

    ''' <summary>
    ''' ISteribarDecoderCallback2 members are implemented with empty bodies. Position, size,
    ''' contrast and result are all discarded.
    ''' </summary>
    Private Sub ISteribarDecoderCallback2_SetCode(ByVal bstrCode As String) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCode

    End Sub

    ''' <summary>
    ''' This is public and has no Implements clause even though it sits among the
    ''' ISteribarDecoderCallback2 members. The interface's contrast call arrives through
    ''' SetCodeContrast1, which is also empty.
    ''' </summary>
    Sub SetCodeContrast(ByVal dContrast As Double)

    End Sub

    ''' <summary>
    ''' The size is ignored here. cCallback also ignores this interface version and takes its
    ''' density from the ISteribarDecoderCallback3 dimension call instead.
    ''' </summary>
    Private Sub ISteribarDecoderCallback2_SetCodeDimension(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeDimension

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeRectangle(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer, ByVal iX3 As Integer, ByVal iY3 As Integer, ByVal iX4 As Integer, ByVal iY4 As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeRectangle

    End Sub

    Sub SetCodeRegionMean(ByVal dMean As Double)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeSubType(ByVal iSubType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeSubType

    End Sub

    Private Sub ISteribarDecoderCallback2_SetCodeType(ByVal iType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetCodeType

    End Sub

    Private Sub ISteribarDecoderCallback2_SetDecodingTime(ByVal iTime As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetDecodingTime

    End Sub

    Sub SetEx2Support(ByVal bSupported As Boolean)

    End Sub

    ''' <summary>
    ''' This interface's grid position is dropped as well, so neither interface version gives this
    ''' class a tube position.
    ''' </summary>
    Private Sub ISteribarDecoderCallback2_SetGridPosition(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetGridPosition

    End Sub

    Private Sub ISteribarDecoderCallback2_SetNumOfCodes(ByVal iFramenumber As Integer, ByVal iNumOfCodes As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetNumOfCodes

    End Sub

    Private Sub ISteribarDecoderCallback2_SetNumOfReedSolomons(ByVal iNumOfReedSolomons As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetNumOfReedSolomons

    End Sub

    Private Sub ISteribarDecoderCallback2_SetPatternQuality(ByVal iQuality As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetPatternQuality

    End Sub

    Sub SetPrintGrowth(ByVal dHorizontal As Double, ByVal dVertical As Double)

    End Sub

    Private Sub ISteribarDecoderCallback2_SetRejectionReason(ByVal iRejectionReason As Integer) Implements SteribarDecoder.ISteribarDecoderCallback2.SetRejectionReason

    End Sub

    Private Sub ISteribarDecoderCallback2_SetResult(ByVal bResult As Boolean) Implements SteribarDecoder.ISteribarDecoderCallback2.SetResult

    End Sub

    ''' <summary>
    ''' The axial non-uniformity value is dropped, as it is in cCallback.
    ''' </summary>
    Public Sub SetAxialNonUniformity1(ByVal dNonUniformity As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetAxialNonUniformity

    End Sub

    ''' <summary>
    ''' In cCallback this call writes the pending code into its grid cell and can raise Finished.
    ''' Here it is empty, so the order in which the decoder reports a code's values does not matter
    ''' to this class.
    ''' </summary>
    Public Sub SetBackgroundContrast(ByVal dContrast As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetBackgroundContrast

    End Sub

    ''' <summary>
    ''' SetCode2 is the only member with a body. RaiseEvent runs each GotCode handler synchronously
    ''' on the thread the decoder calls from. There is no Try here, so an exception thrown by a
    ''' handler propagates back into that decoder call.
    ''' </summary>
    Public Sub SetCode2(ByVal bstrCode As String) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCode
        ' Unlike cCallback, this does not filter the text. Nothing or an empty string is passed on
        ' as is, so handlers must allow for either.
        RaiseEvent GotCode(bstrCode)


    End Sub

    ''' <summary>
    ''' The code contrast is discarded. cCallback does not keep it either, because it stores the
    ''' background contrast instead.
    ''' </summary>
    Public Sub SetCodeContrast1(ByVal dContrast As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeContrast

    End Sub

    ''' <summary>
    ''' Unlike cCallback, which keeps the X size as a density, this class keeps no size at all.
    ''' </summary>
    Public Sub SetCodeDimension2(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeDimension

    End Sub

    Public Sub SetCodeRectangle2(ByVal iX1 As Integer, ByVal iY1 As Integer, ByVal iX2 As Integer, ByVal iY2 As Integer, ByVal iX3 As Integer, ByVal iY3 As Integer, ByVal iX4 As Integer, ByVal iY4 As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeRectangle

    End Sub

    Public Sub SetCodeRegionMean1(ByVal dMean As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeRegionMean

    End Sub

    Public Sub SetCodeSubType2(ByVal iSubType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeSubType

    End Sub

    ''' <summary>
    ''' The type reported through this interface is ignored as well, so the text passed to GotCode
    ''' is never qualified by its code type.
    ''' </summary>
    Public Sub SetCodeType2(ByVal iType As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetCodeType

    End Sub

    Public Sub SetDecodingTime2(ByVal iTime As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetDecodingTime

    End Sub

    Public Sub SetEx2Support1(ByVal bSupported As Boolean) Implements SteribarDecoder.ISteribarDecoderCallback3.SetEx2Support

    End Sub

    ''' <summary>
    ''' Grid position is ignored, so a GotCode handler cannot tell which tube a code came from.
    ''' </summary>
    Public Sub SetGridPosition2(ByVal iX As Integer, ByVal iY As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetGridPosition

    End Sub

    ''' <summary>
    ''' GotCode carries no frame index, so a handler cannot tell codes from successive frames apart.
    ''' </summary>
    Public Sub SetNumOfCodes2(ByVal iFramenumber As Integer, ByVal iNumOfCodes As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetNumOfCodes

    End Sub

    Public Sub SetNumOfReedSolomons2(ByVal iNumOfReedSolomons As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetNumOfReedSolomons

    End Sub

    Public Sub SetPatternQuality2(ByVal iQuality As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetPatternQuality

    End Sub

    ''' <summary>
    ''' The print growth values are discarded, and no quality figure reaches GotCode handlers.
    ''' </summary>
    Public Sub SetPrintGrowth1(ByVal dHorizontal As Double, ByVal dVertical As Double) Implements SteribarDecoder.ISteribarDecoderCallback3.SetPrintGrowth

    End Sub

    Public Sub SetRejectionReason2(ByVal iRejectionReason As Integer) Implements SteribarDecoder.ISteribarDecoderCallback3.SetRejectionReason

    End Sub

    ''' <summary>
    ''' The result is not tied to the code text, so a GotCode handler receives no success flag and
    ''' must judge the text on its own.
    ''' </summary>
    Public Sub SetResult2(ByVal bResult As Boolean) Implements SteribarDecoder.ISteribarDecoderCallback3.SetResult

    End Sub
End Class
