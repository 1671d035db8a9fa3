' Stand-in for the tablet ink platform's real-time stylus (Microsoft.StylusInput and
' Microsoft.StylusInput.PluginData), written from this code's calls only. There is no pen here:
' while enabled, the mouse on the attached control is reported to each asynchronous plug-in as
' stylus input, with positions in ink space (2540 units an inch at the control's resolution).
Imports Microsoft.StylusInput.PluginData

Namespace Microsoft.StylusInput

    Public Enum DataInterestMask
        AllData = -1
    End Enum

    Public Interface IStylusAsyncPlugin
        ReadOnly Property DataInterest As DataInterestMask
        Sub CustomStylusDataAdded(ByVal sender As RealTimeStylus, ByVal data As CustomStylusData)
        Sub [Error](ByVal sender As RealTimeStylus, ByVal data As ErrorData)
        Sub InAirPackets(ByVal sender As RealTimeStylus, ByVal data As InAirPacketsData)
        Sub Packets(ByVal sender As RealTimeStylus, ByVal data As PacketsData)
        Sub RealTimeStylusDisabled(ByVal sender As RealTimeStylus, ByVal data As RealTimeStylusDisabledData)
        Sub RealTimeStylusEnabled(ByVal sender As RealTimeStylus, ByVal data As RealTimeStylusEnabledData)
        Sub StylusButtonDown(ByVal sender As RealTimeStylus, ByVal data As StylusButtonDownData)
        Sub StylusButtonUp(ByVal sender As RealTimeStylus, ByVal data As StylusButtonUpData)
        Sub StylusDown(ByVal sender As RealTimeStylus, ByVal data As StylusDownData)
        Sub StylusInRange(ByVal sender As RealTimeStylus, ByVal data As StylusInRangeData)
        Sub StylusOutOfRange(ByVal sender As RealTimeStylus, ByVal data As StylusOutOfRangeData)
        Sub StylusUp(ByVal sender As RealTimeStylus, ByVal data As StylusUpData)
        Sub SystemGesture(ByVal sender As RealTimeStylus, ByVal data As SystemGestureData)
        Sub TabletAdded(ByVal sender As RealTimeStylus, ByVal data As TabletAddedData)
        Sub TabletRemoved(ByVal sender As RealTimeStylus, ByVal data As TabletRemovedData)
    End Interface

    Public Class AsyncPluginCollection
        Inherits ObjectModel.Collection(Of IStylusAsyncPlugin)
    End Class

    ''' <summary>
    ''' Reports the mouse on the attached control (none when it is Nothing) to the plug-ins while
    ''' Enabled: press, moves with and without a button, release, click (Tap) and double-click.
    ''' </summary>
    Public Class RealTimeStylus
        Private ReadOnly Control As Control

        Public Sub New(ByVal AttachedControl As Control, ByVal UseMouseForInput As Boolean)
            Control = AttachedControl
            If Control Is Nothing Then Return
            AddHandler Control.MouseDown, Sub(s, e) Report(e, Sub(P, At) P.StylusDown(Me, New StylusDownData(At)))
            AddHandler Control.MouseMove,
                Sub(s, e)
                    If e.Button = MouseButtons.None Then
                        Report(e, Sub(P, At) P.InAirPackets(Me, New InAirPacketsData(At)))
                    Else
                        Report(e, Sub(P, At) P.Packets(Me, New PacketsData(At)))
                    End If
                End Sub
            AddHandler Control.MouseUp, Sub(s, e) Report(e, Sub(P, At) P.StylusUp(Me, New StylusUpData(At)))
            AddHandler Control.MouseClick, Sub(s, e) Report(e, Sub(P, At) P.SystemGesture(Me, New SystemGestureData(Microsoft.Ink.SystemGesture.Tap, At)))
            AddHandler Control.MouseDoubleClick, Sub(s, e) Report(e, Sub(P, At) P.SystemGesture(Me, New SystemGestureData(Microsoft.Ink.SystemGesture.DoubleTap, At)))
        End Sub

        Public ReadOnly Property AsyncPluginCollection As New AsyncPluginCollection
        Public Property Enabled As Boolean

        Private Sub Report(ByVal e As MouseEventArgs, ByVal Notify As Action(Of IStylusAsyncPlugin, Point))
            If Not Enabled Then Return
            Dim At = Microsoft.Ink.InkSpace.ToInk(Control, e.Location)
            For Each Plugin In AsyncPluginCollection.ToArray()
                Notify(Plugin, At)
            Next
        End Sub
    End Class

End Namespace

Namespace Microsoft.StylusInput.PluginData

    ''' <summary>One packet of stylus data: X and Y in ink space at indices 0 and 1.</summary>
    Public MustInherit Class StylusDataBase
        Private ReadOnly Values As Integer()

        Friend Sub New(ByVal At As Point)
            Values = {At.X, At.Y}
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Integer
            Get
                Return Values(Index)
            End Get
        End Property
    End Class

    Public Class StylusDownData
        Inherits StylusDataBase
        Friend Sub New(ByVal At As Point)
            MyBase.New(At)
        End Sub
    End Class

    Public Class PacketsData
        Inherits StylusDataBase
        Friend Sub New(ByVal At As Point)
            MyBase.New(At)
        End Sub
    End Class

    Public Class InAirPacketsData
        Inherits StylusDataBase
        Friend Sub New(ByVal At As Point)
            MyBase.New(At)
        End Sub
    End Class

    Public Class StylusUpData
        Inherits StylusDataBase
        Friend Sub New(ByVal At As Point)
            MyBase.New(At)
        End Sub
    End Class

    Public Class SystemGestureData
        Friend Sub New(ByVal Id As Microsoft.Ink.SystemGesture, ByVal At As Point)
            Me.Id = Id
            Me.Point = At
        End Sub

        Public ReadOnly Property Id As Microsoft.Ink.SystemGesture
        ''' <summary>Where the gesture happened, in ink space.</summary>
        Public ReadOnly Property Point As Point
    End Class

    ' Named by the plug-in interface only; this stand-in never sends them.
    Public Class CustomStylusData : End Class
    Public Class ErrorData : End Class
    Public Class RealTimeStylusDisabledData : End Class
    Public Class RealTimeStylusEnabledData : End Class
    Public Class StylusButtonDownData : End Class
    Public Class StylusButtonUpData : End Class
    Public Class StylusInRangeData : End Class
    Public Class StylusOutOfRangeData : End Class
    Public Class TabletAddedData : End Class
    Public Class TabletRemovedData : End Class

End Namespace
