Imports TORTERIO.TORTERIO2DEngine.TORTERIODocuments

''' <summary>
''' The host's drawing view, kept plain: it paints the rooms and desks (polylines) of the current drawing with the
''' document's Scale/Offset transform and asks the script icons to draw themselves through their handlers. A click
''' selects the icon under the mouse (SelectMe) or, on empty space, clears the selection; a drag on a selected icon's
''' grip moves it through its handler (MoveGripPoint while dragging, MoveGripPointEnd on release); a drag on a selected
''' icon with Shift held turns it about its point (RotateDelta, RotateEnd). While a point command runs (placing a desk),
''' a click gives the command its point. The mouse wheel zooms, a drag with the right button pans.
''' </summary>
Public Class DrawingView
    Inherits Control

    ''' <summary>Block name of the desk symbol in the host's palette (1.2 x 0.7 m).</summary>
    Public Const DeskSymbol As String = "Schreibtisch"

    Private m_Doc As XMLDoc
    Private m_Fitted As Boolean
    Private m_DragIcon As ISHGScriptIcon
    Private m_Grip As ISHGGripPoint
    Private m_Rotate As Boolean
    Private m_Moved As Boolean
    Private m_DownAt As Point
    Private m_LastAngle As Double?
    Private m_PanFrom As Point?

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or
                 ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        BackColor = Color.White
        LoadPalette()
    End Sub

    ''' <summary>The host's symbol palette "Arbeitsplätze" with the desk symbol, unless a palette is loaded.</summary>
    Private Shared Sub LoadPalette()
        Dim paletts As Markup.Core.Paletts = Markup.Core.Markup.Instance.Paletts
        If paletts.PalettsItems IsNot Nothing Then Return
        Dim paletteDoc As New XMLDoc("Arbeitsplaetze.dwf.ish.xml")
        paletteDoc.GraphDoc.GeomGroupDefinitions.Add(New ISHGGroupDefinition(DeskSymbol, New RectangleF(-0.6F, -0.35F, 1.2F, 0.7F)), DeskSymbol)
        Dim item As New Markup.Core.PaletteItem With {.Item = New ISHGGroupInstance(DeskSymbol, DeskSymbol, Nothing), .XMLDoc = paletteDoc}
        paletts.PalettsItems = New Dictionary(Of String, List(Of Markup.Core.PaletteItem)) From {{"Arbeitsplätze", New List(Of Markup.Core.PaletteItem) From {item}}}
    End Sub

    ''' <summary>The current drawing; the view follows its change and selection notifications.</summary>
    Private Function CurrentDoc() As XMLDoc
        Dim doc As XMLDoc = XMLDoc.CurrentXMLDoc
        If doc IsNot m_Doc Then
            If m_Doc IsNot Nothing Then
                RemoveHandler m_Doc.GraphDoc.Changed, AddressOf DocChanged
                RemoveHandler m_Doc.GraphDoc.SelectionChanged, AddressOf DocChanged
            End If
            m_Doc = doc
            m_Fitted = False
            If doc IsNot Nothing Then
                AddHandler doc.GraphDoc.Changed, AddressOf DocChanged
                AddHandler doc.GraphDoc.SelectionChanged, AddressOf DocChanged
            End If
        End If
        Return doc
    End Function

    Private Sub DocChanged(ByVal sender As Object, ByVal e As EventArgs)
        Invalidate()
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        CurrentDoc()
    End Sub

#Region "Painting"
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim doc As XMLDoc = CurrentDoc()
        If doc Is Nothing OrElse Width < 20 OrElse Height < 20 Then Return
        Dim gd As ISHGDocument = doc.GraphDoc
        If Not m_Fitted Then FitToIcons(gd)
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Using roomFill As New SolidBrush(Color.FromArgb(246, 244, 236)), font As New Font("Arial", 7)
            For Each poly As ISHGPolyLine In gd.GraphObjects.OfType(Of ISHGPolyLine)()
                Dim pts As PointF() = gd.TransformPoints(poly.Points)
                If poly.GewerkID = 49 Then
                    g.FillPolygon(roomFill, pts)
                    g.DrawPolygon(Pens.DimGray, pts)
                    If gd.Scale >= 8 Then g.DrawString(poly.RKVId, font, Brushes.Gray, pts.Min(Function(p) p.X) + 2, pts.Min(Function(p) p.Y) + 2)
                Else
                    g.DrawPolygon(Pens.Silver, pts)
                End If
            Next
        End Using

        ' The script icons draw themselves; the handler reads the Graphics from the document too.
        gd.Graph = g
        For Each icon As ISHGScriptIcon In gd.GraphObjects.OfType(Of ISHGScriptIcon)().ToList()
            icon.ScriptHandler?.Draw(g, icon)
        Next

        For Each grip As ISHGGripPoint In LiveGrips(gd)
            Dim p As PointF = gd.TransformPoint(grip)
            g.FillRectangle(Brushes.RoyalBlue, p.X - 4, p.Y - 4, 8, 8)
            g.DrawRectangle(Pens.White, p.X - 4, p.Y - 4, 8, 8)
        Next
    End Sub

    ''' <summary>Shows the rooms that hold script icons (all polylines when there are none), 10 px margin.</summary>
    Private Sub FitToIcons(ByVal gd As ISHGDocument)
        Dim polys As List(Of ISHGPolyLine) = gd.GraphObjects.OfType(Of ISHGPolyLine)().Where(Function(p) p.Points IsNot Nothing AndAlso p.Points.Length > 0).ToList()
        If polys.Count = 0 Then Return
        Dim icons As List(Of ISHGScriptIcon) = gd.GraphObjects.OfType(Of ISHGScriptIcon)().ToList()
        Dim rooms As List(Of ISHGPolyLine) = polys.Where(Function(p) p.GewerkID = 49 AndAlso icons.Any(Function(i) Contains(p, i.X, i.Y))).ToList()
        If rooms.Count = 0 Then rooms = polys
        Dim pts As List(Of TORTERIOPoint) = rooms.SelectMany(Function(p) p.Points).ToList()
        Dim minX As Double = pts.Min(Function(p) p.X), maxX As Double = pts.Max(Function(p) p.X)
        Dim minY As Double = pts.Min(Function(p) p.Y), maxY As Double = pts.Max(Function(p) p.Y)
        gd.Rotation = 0
        gd.Scale = System.Math.Min((Width - 20) / System.Math.Max(maxX - minX, 1), (Height - 20) / System.Math.Max(maxY - minY, 1))
        gd.OffsetX = 10 - minX * gd.Scale
        gd.OffsetY = Height - 10 + minY * gd.Scale
        m_Fitted = True
    End Sub

    Private Shared Function Contains(ByVal poly As ISHGPolyLine, ByVal x As Double, ByVal y As Double) As Boolean
        Return x >= poly.Points.Min(Function(p) p.X) AndAlso x <= poly.Points.Max(Function(p) p.X) AndAlso
               y >= poly.Points.Min(Function(p) p.Y) AndAlso y <= poly.Points.Max(Function(p) p.Y)
    End Function

    ''' <summary>Grip points of script icons that are still in the drawing.</summary>
    Private Shared Function LiveGrips(ByVal gd As ISHGDocument) As List(Of ISHGGripPoint)
        Return gd.GripPoints.OfType(Of ISHGGripPoint)().Where(Function(gp) Not gp.Invisible AndAlso TypeOf gp.Owner Is ISHGScriptIcon AndAlso
                                                                  gd.GraphObjects(gp.Owner.Name) Is gp.Owner).ToList()
    End Function
#End Region

#Region "Mouse"
    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Focus()
        Dim doc As XMLDoc = CurrentDoc()
        If doc Is Nothing Then Return
        Dim gd As ISHGDocument = doc.GraphDoc
        If e.Button = MouseButtons.Right Then
            m_PanFrom = e.Location
            Return
        End If
        If e.Button <> MouseButtons.Left Then Return
        If gd.CMDActive Then
            gd.CommitPointCommand(gd.TransformPointCAD(e.Location))
            Invalidate()
            Return
        End If

        m_DownAt = e.Location
        m_Moved = False
        m_LastAngle = Nothing
        m_Rotate = (ModifierKeys And Keys.Shift) = Keys.Shift
        m_Grip = LiveGrips(gd).FirstOrDefault(Function(gp) Distance(gd.TransformPoint(gp), e.Location) <= 6)
        If m_Grip IsNot Nothing Then
            m_DragIcon = CType(m_Grip.Owner, ISHGScriptIcon)
            m_Grip.MoveBasePoint = New TORTERIOPoint(m_Grip.X, m_Grip.Y)
        Else
            Dim hit As ISHGScriptIcon = gd.GraphObjects.OfType(Of ISHGScriptIcon)().Reverse().FirstOrDefault(Function(i) i.PointInObject(New TORTERIOPoint(e.X, e.Y)))
            If hit Is Nothing Then
                gd.DeselectObjects()
            ElseIf Not hit.Selected Then
                gd.DeselectObjects()
                hit.SelectMe()
            End If
            ' Without a grip only a turn can follow.
            m_DragIcon = If(m_Rotate, hit, Nothing)
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If m_Doc Is Nothing Then Return
        Dim gd As ISHGDocument = m_Doc.GraphDoc
        If m_PanFrom.HasValue Then
            gd.OffsetX += e.X - m_PanFrom.Value.X
            gd.OffsetY += e.Y - m_PanFrom.Value.Y
            m_PanFrom = e.Location
            Invalidate()
            Return
        End If
        If m_DragIcon Is Nothing OrElse e.Button <> MouseButtons.Left Then Return
        If Not m_Moved AndAlso Distance(m_DownAt, e.Location) < 3 Then Return

        If m_Rotate Then
            ' The angle of the mouse about the icon's point; screen Y points down, the drawing turns counter-clockwise.
            Dim c As PointF = gd.TransformPoint(m_DragIcon)
            If Distance(c, e.Location) < 5 Then Return
            Dim angle As Double = System.Math.Atan2(c.Y - e.Y, e.X - c.X) * 180 / System.Math.PI
            If m_LastAngle.HasValue Then
                Dim delta As Double = angle - m_LastAngle.Value
                If delta > 180 Then delta -= 360
                If delta < -180 Then delta += 360
                m_DragIcon.RotateDelta(delta)
                m_Moved = True
            End If
            m_LastAngle = angle
        Else
            Dim p As TORTERIOPoint = gd.TransformPointCAD(e.Location)
            m_DragIcon.ScriptHandler.MoveGripPoint(m_Grip, p, m_DragIcon)
            m_Grip.X = m_DragIcon.X
            m_Grip.Y = m_DragIcon.Y
            m_Moved = True
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_PanFrom = Nothing
        Dim icon As ISHGScriptIcon = m_DragIcon
        m_DragIcon = Nothing
        If icon Is Nothing OrElse Not m_Moved OrElse m_Doc Is Nothing Then Return
        If m_Rotate Then
            If icon.InRotate Then icon.RotateEnd(False)
        Else
            icon.ScriptHandler.MoveGripPointEnd(m_Grip, m_Doc.GraphDoc.TransformPointCAD(e.Location), icon)
            m_Grip.X = icon.X
            m_Grip.Y = icon.Y
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        If m_Doc Is Nothing Then Return
        Dim gd As ISHGDocument = m_Doc.GraphDoc
        ' Zooms about the mouse: the model point under it stays in place.
        Dim m As TORTERIOPoint = gd.TransformPointCAD(e.Location)
        gd.Scale *= System.Math.Pow(1.2, e.Delta / 120.0)
        Dim s As PointF = gd.TransformPoint(m)
        gd.OffsetX += e.X - s.X
        gd.OffsetY += e.Y - s.Y
        Invalidate()
    End Sub

    Private Shared Function Distance(ByVal a As PointF, ByVal b As PointF) As Double
        Return System.Math.Sqrt((a.X - b.X) ^ 2 + (a.Y - b.Y) ^ 2)
    End Function
#End Region

End Class
