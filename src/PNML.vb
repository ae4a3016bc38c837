Imports System.Globalization

Namespace Global.PNML

    ''' <summary>
    ''' A transition: its delay, and its input and output arcs in file order (place id, weight).
    ''' </summary>
    Public Class PNMLTransition
        Public ReadOnly Property Delay As Double
        Public ReadOnly Property Inputs As New List(Of KeyValuePair(Of String, Integer))
        Public ReadOnly Property Outputs As New List(Of KeyValuePair(Of String, Integer))

        Public Sub New(ByVal delay As Double)
            Me.Delay = delay
        End Sub
    End Class

    ''' <summary>
    ''' The clock, the tokens in each place by place id (each the time its case started, in arrival
    ''' order) and each enabled transition with the time at which it will fire.
    ''' </summary>
    Public Class GameState
        Public Property Clock As Double
        Public ReadOnly Property PlaceMarking As New Dictionary(Of String, List(Of Double))
        Public ReadOnly Property TransitionMarking As New Dictionary(Of PNMLTransition, Double)
    End Class

    ''' <summary>A P/T net read from a PNML file, with the state of its token game.</summary>
    Public Class PNMLDocument
        ''' <summary>The name of each place by place id, in file order.</summary>
        Public ReadOnly Property PlaceNames As New Dictionary(Of String, String)
        Public ReadOnly Property Transitions As New List(Of PNMLTransition)
        Public ReadOnly Property GameState As New GameState

        ''' <summary>
        ''' Reads the places, transitions and arcs of the first net, pages included. Throws when the
        ''' file cannot be read, has no net, an arc that does not join a place and a transition, or a
        ''' bad number.
        ''' </summary>
        Public Shared Function Load(ByVal fileName As String) As PNMLDocument
            Dim xml As XDocument = XDocument.Load(fileName)
            For Each e As XElement In xml.Descendants()
                e.Name = e.Name.LocalName
            Next
            Dim net As XElement = xml...<net>.FirstOrDefault()
            If net Is Nothing Then Throw New FormatException("The file holds no <net> element.")
            Dim doc As New PNMLDocument
            Dim transitions As New Dictionary(Of String, PNMLTransition)
            For Each p As XElement In net...<place>
                doc.PlaceNames(p.@id) = text(p, "name", p.@id)
                doc.GameState.PlaceMarking(p.@id) = Enumerable.Repeat(0.0, Integer.Parse(text(p, "initialMarking", "0"), CultureInfo.InvariantCulture)).ToList()
            Next
            For Each t As XElement In net...<transition>
                transitions(t.@id) = New PNMLTransition(Double.Parse(text(t, "delay", "0"), NumberStyles.Float, CultureInfo.InvariantCulture))
                doc.Transitions.Add(transitions(t.@id))
            Next
            For Each a As XElement In net...<arc>
                Dim weight As Integer = Integer.Parse(text(a, "inscription", "1"), CultureInfo.InvariantCulture)
                If doc.PlaceNames.ContainsKey(a.@source) AndAlso transitions.ContainsKey(a.@target) Then
                    transitions(a.@target).Inputs.Add(New KeyValuePair(Of String, Integer)(a.@source, weight))
                ElseIf transitions.ContainsKey(a.@source) AndAlso doc.PlaceNames.ContainsKey(a.@target) Then
                    transitions(a.@source).Outputs.Add(New KeyValuePair(Of String, Integer)(a.@target, weight))
                Else
                    Throw New FormatException("Arc " & a.@id & " does not join a place and a transition of the net.")
                End If
            Next
            Return doc
        End Function

        ''' <summary>The text of the element's child called name, or else defaultText.</summary>
        Private Shared Function text(ByVal element As XElement, ByVal name As String, ByVal defaultText As String) As String
            Return If(element.Elements(name).<text>.Value, defaultText)
        End Function
    End Class

End Namespace
