' Loads workplace position rows for the open drawing and shows each one as a script icon, then
' draws, hit-tests, snaps, moves and rotates those icons for the drawing engine. OnXmlDocChanged
' builds one ISHGScriptIcon per row and gives it a TagDataGenericScript holding the row, an
' optional palette item and the last screen bounds. Draw renders either a bitmap pin or a group
' instance made from the palette item, and stores the bounds that PointInObject and GetBounds
' read. During a drag, MoveGripPoint and MoveGripPointEnd call GetGripPointMoved, which snaps to
' the closest edge found by GetSnapObjects or else rounds to the grid; the final position and
' rotation are written back through BLL.FMBelegungLayer. Option Strict Off lets row values such as
' ROTATION, SCALE, X and Y be assigned to numeric properties without explicit casts.
Option Strict Off
Imports ISH
Imports ISH.ISH2DEngine.ISHGraphObjects
Imports ISH.ISH2DEngine.ISHLayers
Imports System.IO
Imports ISH.ISH2DEngine.Math
Imports ISH.ISHGeometrics
Imports ISH.XMLStructure.XMLDocument
Imports ISH.XMLStructure.XMLDocument.XMLDoc
Imports ISH.ISH2DEngine.ISHDocuments
Imports ISH.ISH2DEngine.ISHGraphObjects.ISHGScriptIconManager
Imports ISH.XMLStructure

''' <summary>
''' Dieser Scripticonhandler liest die Belegungsdaten aus der DB und verwaltet die Symbole die Grafisch am Bildschirm gezeichnet werden.
''' </summary>
''' <remarks></remarks>
Public Class Beleg_AP_ScriptIconHandler
  Inherits ISHGScriptIconHandlerBase

  ''' <summary>
  ''' Data source from the constructor, used to write positions and rotations back and for the
  ''' save-command lookup; loading uses the data source passed to OnXmlDocChanged instead.
  ''' </summary>
  Private m_ds As ISHDataSource

  ''' <summary>
  ''' Only read in OnCommandExecuted, to get the current user's ID for the symbol representation
  ''' lookup.
  ''' </summary>
  Private m_AppSpace As DOX.Framework.Core.ApplicationSpace

  ''' <summary>
  ''' Set on every OnXmlDocChanged; SelectMe adds a grip point only when this is True, so without
  ''' write access icons can be selected but not dragged.
  ''' </summary>
  Private m_AllowWrite As Boolean


#Region "Classes"
  ''' <summary>
  ''' One candidate pair of edges found by GetSnapObjects: an edge of the dragged symbol's screen
  ''' outline (source) and an edge of another object (target). The extends arrays are closed
  ''' outlines, so P2 is always P1 + 1 and stays in range. From these four points it derives the
  ''' rotation (TargetDiffAngle) and the snapped screen position (GetTargetPoint).
  ''' </summary>
  Class SnapResult
    Public Property TargetExtends As PointF()

    Public Property TargetP1Index As Integer

    Public Property TargetP2Index As Integer


    Public Property SourceExtends As PointF()

    Public Property SourceP1Index As Integer

    Public Property SourceP2Index As Integer

    Public Property TargetGraphObject As ISHGBase

    Public Property SourceGraphObject As ISHGBase

    Public Property TargetDist As Double

    ''' <summary>
    ''' Midpoint and foot point of the perpendicular that produced this candidate, stored by
    ''' GetSnapObjects.
    ''' </summary>
    Public Property DebugMidPoint As PointF

    Public Property DebugNormPoint As PointF

    ''' <summary>
    ''' Indexes into the closed source outline; GetSnapObjects appends the first point at the end,
    ''' so index Count - 1 is valid.
    ''' </summary>
    Public ReadOnly Property SourcePoint1 As PointF
      Get
        Return SourceExtends(SourceP1Index)
      End Get
    End Property

    Public ReadOnly Property SourcePoint2 As PointF
      Get
        Return SourceExtends(SourceP2Index)
      End Get
    End Property

    Public ReadOnly Property TargetPoint1 As PointF
      Get
        Return TargetExtends(TargetP1Index)
      End Get
    End Property

    Public ReadOnly Property TargetPoint2 As PointF
      Get
        Return TargetExtends(TargetP2Index)
      End Get
    End Property

    Public ReadOnly Property SourceIshPoint1 As ISHPoint
      Get
        Return ISHPoint.FromPointF(SourcePoint1)
      End Get
    End Property

    Public ReadOnly Property SourceIshPoint2 As ISHPoint
      Get
        Return ISHPoint.FromPointF(SourcePoint2)
      End Get
    End Property

    Public ReadOnly Property TargetIshPoint1 As ISHPoint
      Get
        Return ISHPoint.FromPointF(TargetPoint1)
      End Get
    End Property

    Public ReadOnly Property TargetIshPoint2 As ISHPoint
      Get
        Return ISHPoint.FromPointF(TargetPoint2)
      End Get
    End Property

    ''' <summary>
    ''' Direction of the target edge from the x-axis; GetTargetPoint uses it, turned by π, to shift
    ''' the source corners toward the target edge.
    ''' </summary>
    Public ReadOnly Property TargetAngle As Double
      Get
        Return Math.AngleFromXAxisPointF(TargetPoint1, TargetPoint2)
      End Get
    End Property

    Public ReadOnly Property SourceAngle As Double
      Get
        Return Math.AngleFromXAxisPointF(SourcePoint1, SourcePoint2)
      End Get
    End Property

    ''' <summary>
    ''' Gibt den rechtwinkligen winkel der Linie zurück um in einer Drehung zu messen welchen Winkel die beiden
    ''' schiefen Linien zueinander haben
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TargetDiffAngle As Double
      Get
        ' Intersects the source and target edge lines and measures the angle between them at that
        ' point. On each edge the endpoint farther from the intersection is used, and the law of
        ' cosines gives the enclosed angle, folded to at most π/2 so the symbol turns the short
        ' way. A trial rotation then decides the sign. With no intersection the result is 0 and
        ' the symbol is not turned.
        Dim IntersectionPoint As ISHPoint

        Dim SourceDiffAngle As Double = 0.0

        IntersectionPoint = Math.IntersectionVector(SourceIshPoint1, SourceIshPoint2, TargetIshPoint1, TargetIshPoint2, True, True, False)

        If IntersectionPoint IsNot Nothing Then

          Dim BasePoint As ISHPoint
          Dim TargetP1 As ISHPoint

          BasePoint = TargetIshPoint1

          Dim TargetP1_IntersectionPointDist As Double = Math.GetDist2d(IntersectionPoint, TargetIshPoint1)
          Dim TargetP2_IntersectionPointDist As Double = Math.GetDist2d(IntersectionPoint, TargetIshPoint2)

          Dim SourceP1_IntersectionPointDist As Double
          Dim SourceP2_IntersectionPointDist As Double

          TargetP1 = SourceIshPoint1

          SourceP1_IntersectionPointDist = Math.GetDist2d(IntersectionPoint, SourceIshPoint1)
          SourceP2_IntersectionPointDist = Math.GetDist2d(IntersectionPoint, SourceIshPoint2)

          ' The farther endpoint keeps the triangle leg from being zero; with an endpoint lying on
          ' the intersection, the division in the cosine formula below would be by zero.
          If TargetP2_IntersectionPointDist > TargetP1_IntersectionPointDist Then

            BasePoint = TargetIshPoint2

          End If

          If SourceP2_IntersectionPointDist > SourceP1_IntersectionPointDist Then

            TargetP1 = SourceIshPoint2

          End If

          Dim TargetBasePointTargetP1Dist As Double
          Dim BasePointIntersectionPointDist As Double
          Dim TargetP1IntersectionPointDist As Double

          TargetBasePointTargetP1Dist = Math.GetDist2d_sincos(BasePoint, TargetP1)

          BasePointIntersectionPointDist = Math.GetDist2d_sincos(IntersectionPoint, BasePoint)

          TargetP1IntersectionPointDist = Math.GetDist2d_sincos(IntersectionPoint, TargetP1)

          ' Law of cosines at the intersection: cos C = (a² + b² − c²) / (2ab). With legs 3 and 4
          ' and opposite side 5, this gives (9 + 16 − 25) / 24 = 0, so C = π/2.
          SourceDiffAngle = System.Math.Acos((BasePointIntersectionPointDist ^ 2 + TargetP1IntersectionPointDist ^ 2 - TargetBasePointTargetP1Dist ^ 2) / (2 * BasePointIntersectionPointDist * TargetP1IntersectionPointDist))

          ' Lines have no direction, so of two supplementary angles the smaller is used; 2π/3
          ' becomes π/3.
          If SourceDiffAngle > System.Math.PI / 2 Then

            SourceDiffAngle = System.Math.PI - SourceDiffAngle

          End If

          Dim BaseAngle As Double = Math.AngleFromXAxis(IntersectionPoint, BasePoint)

          ' Angles above π are reduced by π so that both directions of one line compare equal.
          If BaseAngle > System.Math.PI Then

            BaseAngle = BaseAngle - System.Math.PI

          End If

          ' Trial rotation of the source endpoint about the intersection by the positive angle, to
          ' test whether that direction makes the edges parallel.
          Dim TargetP1Rot As ISHPoint = Math.RotateVector(IntersectionPoint, TargetP1, SourceDiffAngle)

          Dim TargetP1Angle As Double = Math.AngleFromXAxis(IntersectionPoint, TargetP1Rot)

          If TargetP1Angle > System.Math.PI Then

            TargetP1Angle = TargetP1Angle - System.Math.PI

          End If

          ' Rotates the source endpoint by the positive angle and compares its folded direction
          ' with the target's (0 and π are the same line direction). The angle is negated only
          ' when the positive turn does not make the edges parallel.
          If Not (Math.CmpVal(TargetP1Angle, BaseAngle) OrElse Math.CmpVal(System.Math.Abs(TargetP1Angle - BaseAngle), System.Math.PI)) Then

            SourceDiffAngle = -SourceDiffAngle

          End If
        Else
          ' Parallel or non-intersecting edges need no turn.
          SourceDiffAngle = 0.0

        End If

        Return SourceDiffAngle
      End Get
    End Property

    ''' <summary>
    ''' Maps a cursor screen point to the snapped screen point. It takes the perpendicular foot and
    ''' distance of the cursor on both edge lines, and places m from the target foot point at the
    ''' cursor's distance to the source edge. It then shifts both source corners toward the target
    ''' edge by the difference of the two distances. If a shifted corner lies within 30 units of a
    ''' target corner, m is moved again so those corners meet. With no foot point on the target line
    ''' it returns an empty PointF, which GetGripPointMoved treats as no snap.
    ''' </summary>
    Public Function GetTargetPoint(g As Graphics, point As PointF) As PointF
      Dim TargetSnapPoint As New ISHPoint
      Dim TargetSnapDist As Double = Math.NormalDistExtendet(TargetIshPoint1, TargetIshPoint2, ISHPoint.FromPointF(point), TargetSnapPoint)

      If TargetSnapPoint IsNot Nothing Then

        Dim SourceSnapPoint As New ISHPoint
        Dim SourceSnapDist As Double = Math.NormalDistExtendet(SourceIshPoint1, SourceIshPoint2, ISHPoint.FromPointF(point), SourceSnapPoint)

        Dim RelAngle As Double = Math.AngleFromXAxis(ISHPoint.FromPointF(point), TargetSnapPoint) - System.Math.PI

        RelAngle = RelAngle - System.Math.PI / 2

        Dim m As ISHPoint = Math.PointNormalDist(TargetSnapPoint, RelAngle, System.Math.Abs(SourceSnapDist))

        ' t1 and t2 estimate where the source corners land once the source edge has been moved
        ' onto the target edge.
        Dim t1 As ISHPoint = Math.PointNormalDist(SourceIshPoint1, TargetAngle + System.Math.PI, System.Math.Abs(TargetSnapDist) - System.Math.Abs(SourceSnapDist))
        Dim t2 As ISHPoint = Math.PointNormalDist(SourceIshPoint2, TargetAngle + System.Math.PI, System.Math.Abs(TargetSnapDist) - System.Math.Abs(SourceSnapDist))

        Dim TargetList As ISHPoint() = {TargetIshPoint1, TargetIshPoint2}
        Dim SourceList As ISHPoint() = {t1, t2}

        ' Corner-alignment threshold in screen units. ActuallyDist starts at this value, so only a
        ' pair closer than 30 replaces it, and the loops keep the closest of the four
        ' target/shifted-source corner pairs; with pair distances 40, 12 and 25 the pair at 12 is
        ' kept.
        Dim MinTargetDist As Single = 30.0
        Dim ActuallyDist As Single = MinTargetDist
        Dim DiffRot As Single = 0.0F

        For Each tTarget As ISHPoint In TargetList

          For Each tSource As ISHPoint In SourceList

            Dim ActuallyDistC As Double = Math.GetDist2d_sincosPosNeg(tTarget, tSource)

            If System.Math.Abs(ActuallyDistC) < System.Math.Abs(ActuallyDist) Then

              DiffRot = CSng(Math.AngleFromXAxis(tSource, tTarget))

              ActuallyDist = CSng(ActuallyDistC)

              ' When the direction from source corner to target corner points between π/2 and
              ' 3π/2, the distance is negated so the shift below moves in the matching direction.
              If DiffRot > System.Math.PI / 2 AndAlso DiffRot < System.Math.PI / 2 * 3 Then

                ActuallyDist *= -1.0

              End If

            End If

          Next

        Next

        ' If no pair beat the threshold, ActuallyDist is still 30 and m stays unaligned.
        If ActuallyDist < MinTargetDist Then

          m = Math.PointNormalDist(m, DiffRot - System.Math.PI / 2, ActuallyDist * -1.0)

        End If

        Return m.ToPointF
      End If

      ' PointF at (0, 0); the caller only applies a target with X > 0.
      Return New PointF
    End Function

  End Class

  ''' <summary>
  ''' Per-icon state kept in the icon's Tag: the source row, the screen rectangle from the last
  ''' Draw, the matched palette item, and the group instance that Draw creates from it on first use.
  ''' </summary>
  Public Class TagDataGenericScript

    Public Property Row As DataRow

    Public Property Bounds As RectangleF

    Public Property PaletteItem As Markup.Core.PaletteItem

    Public Property PaletteItemInstance As ISHGBase

    ''' <summary>
    ''' Key used to write the position back; Guid.Empty when the icon has no row.
    ''' </summary>
    Public ReadOnly Property PosUid As Guid
      Get
        If Row IsNot Nothing Then
          Return DirectCast(Row("POS_UID"), Guid)
        Else
          Return Guid.Empty
        End If
      End Get
    End Property

    Public Sub New(sourceRow As DataRow, initialBounds As RectangleF)
      Row = sourceRow
      Bounds = initialBounds
    End Sub

  End Class
#End Region

#Region "Properties"
  ''' <summary>
  ''' Same string as the one passed to the base constructor, which becomes Name and is used to pick
  ''' out this handler's icons and layer.
  ''' </summary>
  Public Const HandlerName As String = "Beleg_AP_ScriptIconHandler"

  ''' <summary>
  ''' Loaded from the resources on the first Draw of an icon without a palette item, then shared by
  ''' all such icons.
  ''' </summary>
  Private m_LocationPin As Bitmap

  ''' <summary>
  ''' Pixel in the unscaled pin bitmap that should sit on the icon's insertion point. It is scaled
  ''' with the bitmap; at scale factor 0.5 the offset becomes (36, 95).
  ''' </summary>
  Private m_LocationPinNullPos As Point = New Point(72, 190)

  ''' <summary>
  ''' Pin width in model units before icon.ScaleX is applied; Draw converts it to screen pixels.
  ''' </summary>
  Private m_LocationPinWidthModel As Double = 1.0

  Private m_LastGripPointMoved As ISHPoint

  Private m_LastMouseGripPointMoved As ISHPoint

#End Region


  ''' <summary>
  ''' Constuktor
  ''' </summary>
  ''' <param name="ds">Das Daten Source Element.</param>
  ''' <remarks></remarks>
  Public Sub New(ds As ISHDataSource, appSpace As DOX.Framework.Core.ApplicationSpace)

    ' The handler name given here is what OnXmlDocChanged compares icons against and stores in
    ' ScriptName.
    MyBase.New("Beleg_AP_ScriptIconHandler", "Arbeitsplatzsymboldarsteller")

    m_ds = ds

    m_AppSpace = appSpace

    RegisterHandler(Me)
  End Sub

  ''' <summary>
  ''' Einhängen des Themas für die Anzeige der Baumdaten
  ''' </summary>
  ''' <param name="xmlDoc"></param>
  ''' <param name="ds"></param>
  ''' <param name="allowWrite"></param>
  ''' <param name="versions"></param>
  ''' <remarks></remarks>
  Public Sub OnXmlDocChanged(xmlDoc As ISH.XMLStructure.XMLDocument.XMLDoc, ds As TORTERIO.XMLStructure.TORTERIODataSource, ByVal allowWrite As Boolean, ByVal versions As String)
    ' Records whether both documents were suspended, so the Catch block resumes them only in that
    ' case.
    Dim needAE As Boolean = False
    Try
      m_AllowWrite = allowWrite

      ' A running draw command is aborted before the icon set is replaced.
      If (xmlDoc IsNot Nothing) AndAlso (xmlDoc.GraphDoc IsNot Nothing) AndAlso xmlDoc.GraphDoc.CMDActive Then
        xmlDoc.GraphDoc.ExcecuteCmd(TORTERIO.TORTERIO2DEngine.TORTERIODocuments.ISHGDocument.DrawCommands.Abort)
      End If

      ' Notifications are held back while icons are rebuilt; after the Try block they are
      ' re-enabled and a single NotifySubscribers call is sent, even when loading failed.
      xmlDoc.GraphDoc.DropNotifySubscribers = True

      ' Three extensions are stripped from the XML path before ".dwf" is added, so "floor.a.b.c"
      ' gives "floor.dwf"; this name selects the rows in GetApPositions.
      Dim tmpFileName As String = Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(Path.GetFileNameWithoutExtension(xmlDoc.XMLPath))) & ".dwf"

      Dim dwgFileName As String = Path.GetFileNameWithoutExtension(xmlDoc.DWGPath) & ".dwg"

      Dim tmpTable As DataTable
      ' An empty version string loads no rows, so the call only removes this handler's existing
      ' icons.
      If versions = String.Empty Then
        tmpTable = Nothing
      Else
        tmpTable = BLL.FMBelegungLayer.GetApPositions(ds, tmpFileName, versions)
      End If

      ' Per call cache from symbol name to palette item. Names without a match are not stored, so
      ' they are searched again for every row that uses them.
      Dim foundPaletteItems As New Dictionary(Of String, Markup.Core.PaletteItem)

      'Objektverbund wiederverwenden
      Dim currentList As ISHGBase() = CType(CurrentXMLDoc.GraphDoc.GraphObjects, IEnumerable).Cast(Of Object)().Select(Function(tBase) CType(tBase, ISHGBase)).Where(Function(tBase) tBase.GraphObjectType = ISH2DEngine.GraphObjectType.gtScriptIcon AndAlso CType(tBase, ISHGScriptIcon).ScriptHandler.Name = Name).ToArray()

      ' Icons of this handler are collected into an array first and then removed by name, so the
      ' live collection is not changed while it is being enumerated. This uses CurrentXMLDoc
      ' rather than the xmlDoc parameter.
      For I As Integer = 0 To currentList.Length - 1
        CurrentXMLDoc.GraphDoc.GraphObjects.Remove(currentList(I).Name)
      Next

      ' With no table the null-conditional yields Nothing, and the If treats that as False.
      If tmpTable?.Rows.Count > 0 Then

        ' The theme is recreated before rows are added; AddTheme drops any theme of the same name
        ' first.
        AddTheme()

        Dim tScriptIcon As ISHGScriptIcon

        xmlDoc.GraphDoc.SuspendAE()
        xmlDoc.SuspendAE()
        needAE = True

        For Each tRow As DataRow In tmpTable.Rows

          Dim symbolName As String = tRow("SYMBOL_NAME").ToString

          Dim foundSymbolName As Boolean = False

          If symbolName <> String.Empty Then

            If foundPaletteItems.ContainsKey(symbolName) = False Then

              ' Flattens all palettes into one sequence of items and matches on the block name;
              ' the first match is cached below.
              Dim palettItems As IEnumerable(Of Markup.Core.PaletteItem) = Markup.Core.Markup.Instance.Paletts.PalettsItems.Values.SelectMany(Of Markup.Core.PaletteItem, Markup.Core.PaletteItem)(Function(list) list, Function(list, item) item).Where(Function(item) item.Item.BlockName = symbolName)

              If palettItems.Count > 0 Then

                foundPaletteItems.Add(symbolName, palettItems(0))

              End If

            End If

            foundSymbolName = foundPaletteItems.ContainsKey(symbolName)
          End If

          ' The POS_UID text becomes the icon's name, and an object already using that key is
          ' removed so AddScriptIcon can insert it.
          Dim posUID As String = tRow("POS_UID").ToString

          If xmlDoc.GraphDoc.GraphObjects.ContainsKey(posUID) Then

            xmlDoc.GraphDoc.GraphObjects.Remove(posUID)

          End If

          ' A null Z_REL becomes height 0.
          tScriptIcon = xmlDoc.GraphDoc.AddScriptIcon(posUID, New ISHPoint(CDbl(tRow("X")), CDbl(tRow("Y")), If(IsDBNull(tRow("Z_REL")), 0, CDbl(tRow("Z_REL")))))

          tScriptIcon.ScriptName = MyBase.Name

          tScriptIcon.Tag = New TagDataGenericScript(tRow, New RectangleF)

          tScriptIcon.IsReadonly = True

          tScriptIcon.SetGripPointVisible(True)

          'GewerkID und Raumn sind nötig um richtig positioniert zu werden
          tScriptIcon.GewerkID = BLL.Common.ObjectKeyProvider.GewerkIds.Arbeitsplatz

          ' The room and table numbers are joined with "-" into the icon's RKV id.
          tScriptIcon.RKVId = tRow("RAUMNUMMER").ToString & "-" & tRow("TISCHNUMMER").ToString

          ' The icon starts with the negated rotation of the first viewport, converted to degrees,
          ' and the stored row rotation is added on top.
          If xmlDoc.IsViewportAviable Then

            tScriptIcon.Rotation = -Math.RadToDegree(DirectCast(xmlDoc.ViewPort.Item(1), ISHAcadViewport).Rotation)

          End If

          tScriptIcon.Rotation += tRow("ROTATION")

          'Layer erzeugen
          tScriptIcon.LayerName = GetLayer(xmlDoc, MyBase.Name).Name


          'Themen Knoten anlegen
          Dim tNode As New ISHGraphNode

          ' The graph node links the icon to this handler's theme; the icon and node reference
          ' each other.
          tScriptIcon.AttachedObjects = tNode

          tNode.GElement = tScriptIcon
          tNode.ThemeStr = MyBase.Name
          SetNodeThemeFieldValues(tNode, tRow)

          If foundSymbolName Then

            Dim palettItem As Markup.Core.PaletteItem = foundPaletteItems(symbolName)

            ' The group definition is copied from the palette's document once per symbol name, so
            ' the document holds the definition that the group instance created in Draw refers to
            ' by block name.
            If xmlDoc.GraphDoc.GeomGroupDefinitions.ContainsKey(symbolName) = False Then

              xmlDoc.GraphDoc.GeomGroupDefinitions.Add(palettItem.XMLDoc.GraphDoc.GeomGroupDefinitions(symbolName), symbolName)

            End If

            CType(tScriptIcon.Tag, TagDataGenericScript).PaletteItem = palettItem

          End If

          ' The row scale drives both the pin width and the scale of the palette group instance in
          ' Draw.
          tScriptIcon.ScaleX = tRow("SCALE")
          tScriptIcon.ScaleY = tRow("SCALE")

        Next

        xmlDoc.GraphDoc.ResumeAE()
        xmlDoc.ResumeAE()

      End If

    Catch ex As Exception

      ' A row that fails skips the ResumeAE calls after the loop.
      If needAE Then
        xmlDoc.GraphDoc.ResumeAE()
        xmlDoc.ResumeAE()
      End If
      LogHandler.ShowError(GetType(Beleg_AP_ScriptIconHandler), "Fehler beim Laden der Positionsdaten.", ex)

    End Try

    ' Runs after success and after a caught failure, undoing the DropNotifySubscribers set at the
    ' start.
    If CurrentXMLDoc?.GraphDoc IsNot Nothing Then
      CurrentXMLDoc.GraphDoc.DropNotifySubscribers = False
      CurrentXMLDoc.GraphDoc.NotifySubscribers(Nothing, Nothing)

    End If

  End Sub


  ''' <summary>
  ''' Sucht den passenden Layer im Dokument, wenn keiner gefunden wurde es wird ein neuer angelegt.
  ''' </summary>
  ''' <param name="xmlDoc"></param>
  ''' <param name="layerName"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Function GetLayer(xmlDoc As ISH.XMLStructure.XMLDocument.XMLDoc, layerName As String) As ISHLayer

    ' An empty name falls back to the handler name.
    If IsDBNull(layerName) OrElse layerName = String.Empty Then
      layerName = MyBase.Name

    End If


    ' An existing layer is reused; otherwise it is created and looked up again, because AddLayer's
    ' return value is not used.
    Dim tLayer As ISHLayer = xmlDoc.GraphDoc.LayerManager.GetLayer(layerName)
    If tLayer Is Nothing Then

      xmlDoc.GraphDoc.LayerManager.AddLayer(layerName, "ISH")
      tLayer = xmlDoc.GraphDoc.LayerManager.GetLayer(layerName)

    End If

    ' These settings are applied on every call, also to a layer that already existed.
    tLayer.InheritFromParent = False

    tLayer.PrintAble = True
    tLayer.DrawOrder = 80
    tLayer.IsVirtual = True


    Return tLayer

  End Function

  ''' <summary>
  ''' Erzeugt ein Thema für die Anzeige von Tree Infos 
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub AddTheme()

    ' Removing first keeps Themes.Add from meeting an existing key when the document is loaded
    ' again.
    If MainXMLDoc.Themes.ContainsKey(MyBase.Name) Then

      MainXMLDoc.Themes.Remove(MyBase.Name)

    End If

    'Themen anlegen
    Dim tTheme As New ISHTheme(MyBase.Name)

    MainXMLDoc.Themes.Add(tTheme, tTheme.ThemeName)

  End Sub

  ''' <summary>
  ''' Erstellt ein neues Datenfeld(Spalte) in dem Theme zur Speicherung von Sensordaten
  ''' </summary>
  ''' <param name="theme"></param>
  ''' <param name="fieldName"></param>
  ''' <param name="displayName"></param>
  ''' <remarks></remarks>
  Private Sub AddUpdateField(theme As ISH.XMLStructure.ISHTheme, fieldName As String, displayName As String)

    ' Adds the field only when the theme does not have it yet, so repeated calls do not duplicate
    ' it; new fields are typed VarChar.
    If theme.GetField(fieldName) Is Nothing Then

      Dim tRow As DataRow = theme.FieldTable.NewRow

      tRow.Item(ISHTheme.ThemeFieldCols.Name) = fieldName
      tRow.Item(ISHTheme.ThemeFieldCols.DisplayName) = displayName
      tRow.Item(ISHTheme.ThemeFieldCols.TypeInt) = ISHTheme.ThemeFieldDataTyp.VarChar

      theme.AddField(tRow)

    End If

  End Sub
  ''' <summary>
  ''' Fügt oder Setzt einen Thementabellenwert eines Sensorknotens
  ''' </summary>
  ''' <param name="node"></param>
  ''' <remarks></remarks>
  Private Sub SetNodeThemeFieldValues(node As ISHGraphNode, row As DataRow)

    ' Suspends only when the document is not suspended already. When called from OnXmlDocChanged,
    ' which has suspended both documents, this method leaves resuming to the caller.
    Dim needAE As Boolean = False

    If XMLDoc.CurrentXMLDoc.IsAESuspended = False Then

      XMLDoc.CurrentXMLDoc.SuspendAE()

      XMLDoc.CurrentXMLDoc.GraphDoc.SuspendAE()

      needAE = True

    End If

    ' Reading the node's theme values happens inside the suspended section.
    Dim dt As DataTable = node.ThemeFieldValues

    If needAE Then

      XMLDoc.CurrentXMLDoc.ResumeAE()

      XMLDoc.CurrentXMLDoc.GraphDoc.ResumeAE()

    End If

  End Sub


  ''' <summary>
  ''' After a DOX_Save whose parameter names an icon of this handler, the position row is read
  ''' again, the icon is moved to its stored X and Y, and the coloring and labeling plug-ins are
  ''' asked to refresh. Any failure, including an empty position table at Rows(0), ends in the Catch
  ''' block and is only logged.
  ''' </summary>
  Private Sub OnCommandExecuted(e As DOX.Framework.Core.Events.CommandExecutedEventArgs)
    Try
      'Bei Save Action: Objekt anklicken, navigieren und Werte anzeigen.
      If e.Command.Name = "DOX_Save" Then

        If TypeOf e.Param Is DOX.Framework.Core.SingleEntryCommandParameter Then
          Dim p As DOX.Framework.Core.SingleEntryCommandParameter = DirectCast(e.Param, DOX.Framework.Core.SingleEntryCommandParameter)

          Dim currentDoc As XMLDoc = XMLDoc.CurrentXMLDoc

          ' With no current document the null-conditional gives Nothing and the branch is skipped.
          If currentDoc?.GraphDoc.GraphObjects.ContainsKey(p.GUID) Then


            Dim tScriptIcon As ISHGScriptIcon = CType(XMLDoc.CurrentXMLDoc.GraphDoc.GraphObjects.Item(p.GUID), ISHGScriptIcon)

            If TypeOf tScriptIcon.Tag Is TagDataGenericScript Then

              Dim myElement As DOX.Framework.Core.PIDXEntry = DOX.Framework.Core.DataElements.SelectElement(m_ds, p.GUID, "")
              Dim userint As Integer = m_AppSpace.SecurityProvider.RKVSecurityProperty.CurrentUser.ID
              ' The symbol representation for the current user selects which position record of
              ' the element is loaded.
              Dim dataelementsymbid As Guid = DOX.Framework.Core.DataSettings.SpecialFunctions.GetSymbRepresentation(m_ds, DOX.Framework.Core.FixedGUIDs.BAUDOK_AppSpaceUid, userint)
              Dim dataelementposition As DataTable = DOX.Framework.Core.DataElementPosition.SelectPosition(m_ds, currentDoc.XMLPath, New Guid(myElement.GUID), dataelementsymbid)

              CType(tScriptIcon.Tag, TagDataGenericScript).Row = dataelementposition.Rows.Item(0)

              'Werte neu setzen
              SetNodeThemeFieldValues(CType(tScriptIcon.AttachedObjects, ISHGraphNode), dataelementposition.Rows.Item(0))

              tScriptIcon.X = dataelementposition.Rows.Item(0)("X")
              tScriptIcon.Y = dataelementposition.Rows.Item(0)("Y")


              ' Eigenschaftenfärbung neu setzen
              PlugInLib.PlugInManager.Instance.PublishInformation("Eigenschaftenfärbung", "DOX_BK_HANDLER", Nothing, Nothing)

              'Labelfeld + Marktextfeld
              PlugInLib.PlugInManager.Instance.PublishInformation("Beschriften", "DOX_BK_HANDLER", Nothing, Nothing)

            End If

          End If

        End If

      End If

    Catch ex As Exception

      LogHandler.LogError(GetType(Beleg_AP_ScriptIconHandler), "Error in handling CommandExecuted.", ex)

    End Try
  End Sub


  ''' <summary>
  ''' Icons without a palette item are drawn as a pin bitmap with text lines below it; icons with
  ''' one are drawn through a group instance created on first draw, with text to the right. Both
  ''' paths store the screen rectangle in d.Bounds. Errors are logged, not rethrown, so a bad icon
  ''' does not stop the redraw.
  ''' </summary>
  Public Overrides Sub Draw(g As Graphics, icon As ISHGScriptIcon)
#Region "Init Screen Koords"

    Dim TranspScreenP As PointF

    Try


      ' Screen position of the icon's insertion point; also the pivot for view rotation.
      TranspScreenP = icon.Document.TransformPoint(icon)

      Dim d As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

      If d IsNot Nothing Then

        Dim row As DataRow = d.Row

        ' The current transform is saved so it can be restored after rotating the canvas for this
        ' icon.
        Dim transformMatrix As Drawing2D.Matrix = g.Transform.Clone

        ' A null TEXTSCALE counts as 1; a value of 0 or below suppresses the text.
        Dim textScale As Double = If(IsDBNull(d.Row.Item("TEXTSCALE")), 1.0, d.Row.Item("TEXTSCALE"))

#End Region

        If d.PaletteItem Is Nothing Then

          If m_LocationPin Is Nothing Then

            m_LocationPin = My.Resources.Lupe

          End If

          ' Pin width in pixels from the model width times ScaleX; the height keeps the bitmap's
          ' aspect ratio. For a bitmap 144 pixels wide drawn at w = 72, scaleFactor is 0.5.
          Dim w As Integer = CInt(icon.Document.TransformDist2d(m_LocationPinWidthModel * icon.ScaleX))

          Dim scaleFactor As Double = (CDbl(w) / CDbl(m_LocationPin.Width))

          Dim h As Double = m_LocationPin.Height * scaleFactor

          'Referenz Symbol
          Dim clippingMatrix As Drawing2D.Matrix = g.Transform.Clone

          If Not CurrentXMLDoc.GraphDoc.Rotation = 0 Then

            'Zeichenfläche um den Punkt des Symbolsdrehen
            clippingMatrix.RotateAt(CSng(Math.RadToDegree(CurrentXMLDoc.GraphDoc.Rotation)), TranspScreenP)

            ' The canvas is turned about the icon's screen point so the pin stays upright relative
            ' to the rotated view.
            g.Transform = clippingMatrix

          End If

          ' Top-left corner chosen so the bitmap's null-position pixel falls on the icon's screen
          ' point; the values are converted to integers for Point.
          Dim position As New Point(TranspScreenP.X - m_LocationPinNullPos.X * scaleFactor, TranspScreenP.Y - m_LocationPinNullPos.Y * scaleFactor)

          'Symbol zeichnen
          g.DrawImage(m_LocationPin, position.X, position.Y, w, CInt(h))

          If textScale > 0.0 Then
            Dim zaehlertext As String = ""
            Dim zaehlerartikeltext As String = ""

            Dim BemText As New Font("Arial", CSng(CurrentXMLDoc.GraphDoc.TransformDist2d(0.3 * icon.ScaleY * textScale)))

            'Zählertext zeichnen
            g.DrawString(zaehlertext, BemText, Brushes.Black, CSng(position.X), CSng(position.Y + h + 5))

            ' The height of a sample string sets the offset of the second, smaller line below the
            ' first.
            Dim zaehlerartikeltextSize As SizeF = g.MeasureString("Zg", BemText)

            BemText.Dispose()
            BemText = New Font("Arial", CSng(CurrentXMLDoc.GraphDoc.TransformDist2d(0.15 * icon.ScaleY * textScale)))

            g.DrawString(zaehlerartikeltext, BemText, Brushes.Gray, CSng(position.X), CSng(position.Y + h + zaehlerartikeltextSize.Height + 5))
            BemText.Dispose()


          End If

          If icon.Selected Then

            DrawSelectionBorder(g, position, w, CSng(h))

          End If

          g.Transform = transformMatrix

          ' Screen-space rectangle read later by PointInObject and GetBounds.
          d.Bounds = New RectangleF(position.X, position.Y, w, h)

        Else
          Dim paletteItemInstance As ISHGGroupInstance
          ' The group instance is built once. Its scale is the palette scale times the icon scale,
          ' its rotation is the icon's current rotation, and attributes are copied so the
          ' palette's own attribute objects are not shared.
          If d.PaletteItemInstance Is Nothing Then

            Dim palItem As ISHGGroupInstance = DirectCast(d.PaletteItem.Item, ISHGGroupInstance)
            d.PaletteItemInstance = New ISHGGroupInstance(Guid.NewGuid.ToString, palItem.BlockName, icon)
            paletteItemInstance = DirectCast(d.PaletteItemInstance, ISHGGroupInstance)
            paletteItemInstance.ScaleX = palItem.ScaleX * icon.ScaleX
            paletteItemInstance.ScaleY = palItem.ScaleY * icon.ScaleY
            paletteItemInstance.Rotation = icon.Rotation
            paletteItemInstance.Document = icon.Document
            If palItem.Attributes IsNot Nothing Then
              For Each attr As ISHGAttribute In palItem.Attributes
                paletteItemInstance.Attributes.Add(attr.Copy)
              Next
            End If
          Else
            paletteItemInstance = CType(d.PaletteItemInstance, ISHGGroupInstance)
          End If

          If icon.Selected Then

            ' The selection border is drawn before the symbol, so the symbol appears on top of it.
            paletteItemInstance.DrawSelectionBorder(g)

          End If

          paletteItemInstance.Draw(g)

          Dim b As RectangleF = paletteItemInstance.GetBounds

          ' The instance bounds are turned into screen coordinates so d.Bounds uses the same space
          ' in both drawing paths.
          Dim location As PointF = icon.Document.TransformPoint(ISHPoint.FromPointF(b.Location))
          Dim w As Double = icon.Document.TransformDist2d(b.Width)
          Dim h As Double = icon.Document.TransformDist2d(b.Height)

          d.Bounds = New RectangleF(location.X, location.Y, w, h)

          Dim bemerkungText As String = ""
          Dim zaehlerartikeltext As String = ""

          Dim clippingMatrix As Drawing2D.Matrix = g.Transform.Clone

          If Not CurrentXMLDoc.GraphDoc.Rotation = 0 Then

            'Zeichenfläche um den Punkt des Symbolsdrehen
            clippingMatrix.RotateAt(CSng(Math.RadToDegree(CurrentXMLDoc.GraphDoc.Rotation)), TranspScreenP)

            g.Transform = clippingMatrix

          End If

          If textScale > 0.0 Then

            Dim zaehlerTextFont As New Font("Arial", CSng(CurrentXMLDoc.GraphDoc.TransformDist2d(0.3 * icon.ScaleY * textScale)))
            Dim zaehlerTextSize As SizeF = g.MeasureString("Zg", zaehlerTextFont)
            Dim zaehlerartikeltextFont As New Font("Arial", CSng(CurrentXMLDoc.GraphDoc.TransformDist2d(0.15 * icon.ScaleY * textScale)))

            ' Gap of 0.1 model units between the symbol and the text, converted to pixels.
            Dim rand As Double = CurrentXMLDoc.GraphDoc.TransformDist2d(0.1)

            'Zählertext zeichnen
            Dim textX As Double = location.X + w + rand
            ' Text starts right of the symbol; the second line follows 1.05 line heights below the
            ' first.
            Dim textY As Double = location.Y - h / 2 - zaehlerTextSize.Height / 2
            g.DrawString(bemerkungText, zaehlerTextFont, Brushes.Black, textX, textY)
            g.DrawString(zaehlerartikeltext, zaehlerartikeltextFont, Brushes.Gray, textX, textY + zaehlerTextSize.Height * 1.05)
            zaehlerTextFont.Dispose()
            zaehlerartikeltextFont.Dispose()


          End If

          ' Restores the transform saved before the canvas was rotated.
          g.Transform = transformMatrix

        End If


      End If

    Catch ex As Exception

      LogHandler.LogError(GetType(Beleg_AP_ScriptIconHandler), "Error in drawing tree symbol.", ex)

    End Try

  End Sub

  ''' <summary>
  ''' Liefert das Ziel Objekt das mit der gruppe des übergebenen Gruppeninstanz Objektes gesnappt werden kann.
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetSnapObjects(g As Graphics, icon As ISHGScriptIcon, tInstance As ISHGGroupInstance) As SnapResult
    ' Only a selected icon looks for snap targets. It tests every edge of its closed screen
    ' outline against every edge of each other script icon, or of each room polyline when line
    ' snapping is on. Candidates go into a list sorted by distance, and the closest one is
    ' returned. It returns Nothing when nothing lies within range.
    If icon.Selected Then

      ' Keyed by distance rounded to Single; a later candidate with an equal key is dropped, so
      ' the first one found at that distance is kept.
      Dim OutList As New SortedList(Of Single, SnapResult)

      Dim SourceExtends As PointF() = tInstance.ExtendsScreen
      Dim SourceExtendsList As List(Of PointF) = If(SourceExtends Is Nothing, Nothing, SourceExtends.ToList)
      ' Without a screen outline the symbol has no edge to snap with.
      If SourceExtendsList Is Nothing Then Return Nothing

      ' Distances must be strictly above 0, so an edge lying exactly on the line of a target edge
      ' gives no candidate.
      Dim MinCurrentDist As Integer = 0

      Dim MaxDist As Integer = 100

      Dim SnapToPolyline As Boolean = (icon.Document.SnapMode And ISHGDocument.SnapModes.SnapTo_FG_Line) = ISHGDocument.SnapModes.SnapTo_FG_Line
      Dim SnapToScriptIcon As Boolean = (icon.Document.SnapMode And ISHGDocument.SnapModes.SnapTo_TreeSymbol) = ISHGDocument.SnapModes.SnapTo_TreeSymbol

      ' Appending the first point closes the outline, so consecutive pairs include the closing
      ' edge; four rectangle corners become five points and four edges.
      If Not Math.CmpPoint(ISHPoint.FromPointF(SourceExtendsList(0)), ISHPoint.FromPointF(SourceExtendsList(SourceExtendsList.Count - 1))) Then

        SourceExtendsList.Add(SourceExtendsList(0))

      End If

      For Each tGraphObject As ISHGBase In icon.Document.GraphObjects

        Dim TargetGraphObject As ISHGBase = Nothing

        Dim TargetExtendsList As List(Of PointF) = Nothing

        'ScriptIcon
        If SnapToScriptIcon AndAlso tGraphObject.GraphObjectType = ISH2DEngine.GraphObjectType.gtScriptIcon AndAlso Not tGraphObject.Name = icon.Name Then

          ' Other script icons are matched within 100 screen units; icons without a group instance
          ' have no outline and are skipped below.
          TargetGraphObject = tGraphObject

          Dim TargetExtends As PointF() = CType(tGraphObject, ISHGScriptIcon).ExtendsScreen

          If TargetExtends IsNot Nothing Then

            TargetExtendsList = TargetExtends.ToList

          End If

          MaxDist = 100
        ElseIf SnapToPolyline AndAlso tGraphObject.GraphObjectType = ISH2DEngine.GraphObjectType.gtPolyline AndAlso tGraphObject.GewerkID = BLL.Common.ObjectKeyProvider.GewerkIds.Raum Then

          ' Only polylines that belong to rooms count, and they are matched within 20 screen
          ' units.
          TargetGraphObject = tGraphObject

          Dim tPolyLine As ISHGPolyLine = DirectCast(tGraphObject, ISHGPolyLine)

          Dim TargetExtends As PointF() = icon.Document.TransformPoints(tPolyLine.Points)

          If TargetExtends IsNot Nothing Then

            TargetExtendsList = TargetExtends.ToList

          End If

          MaxDist = 20

        End If

        If TargetGraphObject IsNot Nothing AndAlso TargetExtendsList IsNot Nothing Then

          If Not Math.CmpPoint(ISHPoint.FromPointF(TargetExtendsList(0)), ISHPoint.FromPointF(TargetExtendsList(TargetExtendsList.Count - 1))) Then

            TargetExtendsList.Add(TargetExtendsList(0))

          End If

          For ti As Integer = 0 To SourceExtendsList.Count - 2

            For tj As Integer = 0 To TargetExtendsList.Count - 2

              Dim iti As Integer = ti + 1
              Dim itj As Integer = tj + 1

              Dim SnapPoint1 As New ISHPoint

              ' Two tests per edge pair: the target edge's midpoint against the source edge line,
              ' then the source edge's midpoint against the target edge line.
              Dim MidPoint1 As ISHPoint = Math.GetMidPoint(ISHPoint.FromPointF(TargetExtendsList(tj)), ISHPoint.FromPointF(TargetExtendsList(itj)))

              Dim Dist1 As Double = Math.NormalDist(ISHPoint.FromPointF(SourceExtendsList(ti)), ISHPoint.FromPointF(SourceExtendsList(iti)), MidPoint1, SnapPoint1)

              If Dist1 > MinCurrentDist AndAlso Dist1 < MaxDist Then

                Dim tSnapData1 As New SnapResult
                tSnapData1.TargetExtends = TargetExtendsList.ToArray
                tSnapData1.TargetP1Index = tj
                tSnapData1.TargetP2Index = itj

                tSnapData1.SourceExtends = SourceExtendsList.ToArray
                tSnapData1.SourceP1Index = ti
                tSnapData1.SourceP2Index = iti

                tSnapData1.TargetGraphObject = TargetGraphObject
                tSnapData1.SourceGraphObject = icon

                tSnapData1.DebugMidPoint = MidPoint1.ToPointF
                tSnapData1.DebugNormPoint = SnapPoint1.ToPointF

                If OutList.ContainsKey(CSng(Dist1)) = False Then

                  OutList.Add(CSng(Dist1), tSnapData1)

                End If

              End If

              Dim SnapPoint2 As New ISHPoint
              Dim MidPoint2 As ISHPoint = Math.GetMidPoint(ISHPoint.FromPointF(SourceExtendsList(ti)), ISHPoint.FromPointF(SourceExtendsList(iti)))
              Dim Dist2 As Double = Math.NormalDist(ISHPoint.FromPointF(TargetExtendsList(tj)), ISHPoint.FromPointF(TargetExtendsList(itj)), MidPoint2, SnapPoint2)

              If Dist2 > MinCurrentDist AndAlso Dist2 < MaxDist Then

                Dim tSnapData2 As New SnapResult
                tSnapData2.TargetExtends = TargetExtendsList.ToArray
                tSnapData2.TargetP1Index = tj
                tSnapData2.TargetP2Index = itj

                tSnapData2.SourceExtends = SourceExtendsList.ToArray
                tSnapData2.SourceP1Index = ti
                tSnapData2.SourceP2Index = iti

                tSnapData2.TargetGraphObject = TargetGraphObject
                tSnapData2.SourceGraphObject = icon

                tSnapData2.DebugMidPoint = MidPoint2.ToPointF
                tSnapData2.DebugNormPoint = SnapPoint2.ToPointF

                If OutList.ContainsKey(CSng(Dist2)) = False Then

                  OutList.Add(CSng(Dist2), tSnapData2)

                End If

              End If

            Next

          Next

        End If


      Next


      If OutList.Count > 0 Then

        ' The list is sorted ascending, so the first entry has the smallest distance.
        Return OutList.ElementAt(0).Value

      End If

    End If

    Return Nothing

  End Function


  Private Sub DrawSelectionBorder(g As Graphics, basePoint As PointF, width As Single, height As Single)

    ' Half-transparent red fill over the pin, with a 2-pixel red frame drawn 2 pixels outside it.
    g.FillRectangle(New SolidBrush(Color.FromArgb(128, 200, 0, 0)), basePoint.X, basePoint.Y, width, height)

    ' Rahmen zeichnen
    Dim pen As New Pen(Color.Red, 2)
    g.DrawRectangle(pen, basePoint.X - 2, basePoint.Y - 2, width + 4, height + 4)

  End Sub

  ''' <summary>
  ''' Hit test for area selection. A rectangle of the icon's bounds size is centered on the icon's
  ''' position and intersected with the area; with empty bounds a zero-size rectangle at the
  ''' position is used. Any intersection point counts as a hit.
  ''' </summary>
  Public Overrides Function AreaIntersects(area As TORTERIOGeometrics.TORTERIOPoint(), icon As ISHGScriptIcon) As Boolean

    Dim tBounds As RectangleF = icon.GetBounds

    Dim tOverlaidRect As New ISHRectangle(icon.X, icon.Y, 0.0, 0.0)

    If tBounds <> RectangleF.Empty Then

      tOverlaidRect.Left -= tBounds.Width / 2.0F
      tOverlaidRect.Bottom -= tBounds.Height / 2.0F

      tOverlaidRect.Right = tOverlaidRect.Left + tBounds.Width
      tOverlaidRect.Top = tOverlaidRect.Bottom + tBounds.Height

    End If


    Dim IntersectList As List(Of ISHPoint) = Math.IntersectionAreaWithArea(area, tOverlaidRect.ToPointArray)

    Return IntersectList IsNot Nothing AndAlso IntersectList.Count > 0

  End Function

  Public Overrides Sub DeselectMe(icon As ISHGScriptIcon)

    ' The grip point key matches the one SelectMe creates, so deselecting removes that handle.
    icon.Document.SuspendAE()

    icon.SetSelection(False)

    icon.Document.GripPoints.Remove(icon.Name & "ICO_0")

    'Objekt aus Selektierten Objekten entfernen
    icon.RemoveSelectedObject(icon, False)

    icon.Document.ResumeAE()

  End Sub

  ''' <summary>
  ''' Returns the instance's four screen corners moved by 2 pixels. The corners are first turned
  ''' back about the insertion point by the instance rotation, offset in x and y with signs fixed
  ''' per corner index, and then turned forward again.
  ''' </summary>
  Public Function DrawSelectionBorderx(inst As ISHGGroupInstance) As PointF()

    Dim ExtendsScreen As PointF() = inst.ExtendsScreen

    If ExtendsScreen IsNot Nothing Then

      Dim Basis As ISHPoint = ISHPoint.FromPointF(inst.Document.TransformPoint(inst))

      For I As Integer = 0 To ExtendsScreen.Length - 1

        ExtendsScreen(I) = Math.RotateVector(Basis, ISHPoint.FromPointF(ExtendsScreen(I)), Math.DegreeToRad(inst.Rotation)).ToPointF

      Next

      Dim tClipOffset As Single = 2.0
      Dim tNewPoints(3) As PointF
      tNewPoints(0) = New PointF(ExtendsScreen(0).X - tClipOffset, ExtendsScreen(0).Y + tClipOffset)
      tNewPoints(1) = New PointF(ExtendsScreen(1).X + tClipOffset, ExtendsScreen(1).Y + tClipOffset)
      tNewPoints(2) = New PointF(ExtendsScreen(2).X + tClipOffset, ExtendsScreen(2).Y - tClipOffset)
      tNewPoints(3) = New PointF(ExtendsScreen(3).X - tClipOffset, ExtendsScreen(3).Y - tClipOffset)

      For I As Integer = 0 To ExtendsScreen.Length - 1

        tNewPoints(I) = Math.RotateVector(Basis, ISHPoint.FromPointF(tNewPoints(I)), Math.DegreeToRad(-inst.Rotation)).ToPointF

      Next

      Return tNewPoints

    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' Converts the screen rectangle from the last Draw back into model size and centers it on the
  ''' icon's position. An icon without a Tag gets an empty rectangle.
  ''' </summary>
  Public Overrides Function GetBounds(icon As ISHGScriptIcon) As RectangleF

    If icon.Tag IsNot Nothing Then

      Dim tagData As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

      Dim tmpRectF As RectangleF = tagData.Bounds

      icon.Document.TransformPointWithRotation(icon)

      Dim w As Single = icon.Document.TransformDist2d(New Point(0, 0), New Point(tmpRectF.Width, 0)).X
      Dim h As Single = icon.Document.TransformDist2d(New Point(0, 0), New Point(0, tmpRectF.Height)).Y

      Return New RectangleF(icon.X - w / 2.0F, icon.Y - h / 2.0F, w, h)

    End If

    Return New RectangleF

  End Function

  ''' <summary>
  ''' Only an icon drawn through a group instance has an outline; pin icons return Nothing, which
  ''' GetSnapObjects treats as having no edges.
  ''' </summary>
  Public Overrides Function ExtendsScreen(icon As ISHGScriptIcon) As Global.System.Drawing.PointF()
    If icon.Tag IsNot Nothing AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItemInstance IsNot Nothing AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItemInstance.GraphObjectType = ISH2DEngine.GraphObjectType.gtGroupInstance Then
      Return CType(CType(icon.Tag, TagDataGenericScript).PaletteItemInstance, ISHGGroupInstance).ExtendsScreen

    End If

    Return Nothing

  End Function

  Public Function Extends(icon As ISHGScriptIcon) As Global.TORTERIO.TORTERIOGeometrics.TORTERIOPoint()
    If icon.Tag IsNot Nothing AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItemInstance IsNot Nothing AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItemInstance.GraphObjectType = ISH2DEngine.GraphObjectType.gtGroupInstance Then
      Return CType(CType(icon.Tag, TagDataGenericScript).PaletteItemInstance, ISHGGroupInstance).Extends

    End If

    Return Nothing

  End Function

  ''' <summary>
  ''' Icon and instance are first moved to the raw cursor point, so the outline that snapping
  ''' measures sits at the cursor. The snapped point from GetGripPointMoved then replaces it. Both
  ''' points are kept in fields after each step.
  ''' </summary>
  Public Overrides Sub MoveGripPoint(GripPoint As ISHGGripPoint, Point As TORTERIOGeometrics.TORTERIOPoint, icon As ISHGScriptIcon)

    Dim tBaseInst As ISHGBase = Nothing

    icon.X = Point.X
    icon.Y = Point.Y

    If TypeOf icon?.Tag Is TagDataGenericScript AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItem IsNot Nothing Then

      tBaseInst = CType(icon.Tag, TagDataGenericScript).PaletteItemInstance
      tBaseInst.X = Point.X
      tBaseInst.Y = Point.Y

    End If

    Dim newPoint As ISHPoint = GetGripPointMoved(icon.Document, Point, icon, False)

    icon.X = newPoint.X
    icon.Y = newPoint.Y

    If tBaseInst IsNot Nothing Then

      tBaseInst.X = newPoint.X
      tBaseInst.Y = newPoint.Y


    End If

    m_LastGripPointMoved = newPoint

    m_LastMouseGripPointMoved = Point


  End Sub

  ''' <summary>
  ''' Snapping is tried only for icons with a group instance. A snap result turns the icon by the
  ''' edge angle, unless a rotation is already running, and moves it to the target point converted
  ''' back to model coordinates. Without a result, any running rotation is aborted and, with the
  ''' sensitive grid on, the point is rounded to the grid. Otherwise the point is returned
  ''' unchanged.
  ''' </summary>
  Private Function GetGripPointMoved(doc As ISHGDocument, point As ISHPoint, icon As ISHGScriptIcon, isEnd As Boolean) As ISHPoint

    Dim tSnapPoint As ISHPoint = point

    Dim tSnapResult As SnapResult = Nothing


    If icon?.Tag IsNot Nothing Then

      Dim tTagData As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

      If tTagData.PaletteItemInstance IsNot Nothing Then

        If (doc.SnapMode And ISHGDocument.SnapModes.SnapTo_FG_Line) = ISHGDocument.SnapModes.SnapTo_FG_Line OrElse (doc.SnapMode And ISHGDocument.SnapModes.SnapTo_TreeSymbol) = ISHGDocument.SnapModes.SnapTo_TreeSymbol Then

          tSnapResult = GetSnapObjects(doc.Graph, icon, tTagData.PaletteItemInstance)

        End If

        If tSnapResult IsNot Nothing Then

          If icon.InRotate = False Then

            icon.RotateDelta(Math.RadToDegree(tSnapResult.TargetDiffAngle))

          End If

          Dim SourcePoint As PointF = doc.TransformPoint(point)
          Dim TargetPoint As PointF = tSnapResult.GetTargetPoint(doc.Graph, SourcePoint)

          ' GetTargetPoint returns (0, 0) when it finds no target foot point, so only a positive X
          ' is applied.
          If TargetPoint.X > 0 Then

            tSnapPoint = doc.TransformPointCAD(TargetPoint)

          End If

        Else

          If icon.InRotate Then

            icon.RotateEnd(True)

          End If

          If (doc.SnapMode And ISHGDocument.SnapModes.SensitiveGrid) = ISHGDocument.SnapModes.SensitiveGrid Then

            Dim tGrid As Double = doc.GridSpacing
            Dim tmpPoint As ISHPoint = point
            Dim tmpAcadVP As ISHAcadViewport = Nothing
            'RotationNullpunkt 
            If CurrentXMLDoc.IsViewportAviable Then

              ' The grid is aligned with the rotated view: the point is turned about the
              ' viewport's rotation null point, rounded, then turned back.
              tmpAcadVP = CurrentXMLDoc.ViewPort(1)
              tmpPoint = Math.RotateVector(New ISHPoint(tmpAcadVP.RotationNullPoint.x, tmpAcadVP.RotationNullPoint.y), point, doc.Rotation)

            End If

            Dim tmpAdaptPoint As ISHPoint = New ISHPoint(tmpPoint.X - doc.GridBasePoint.X, tmpPoint.Y - doc.GridBasePoint.Y)
            ' Math.Round rounds halves to even. With spacing 0.5 and base (0, 0), the point (1.26,
            ' 3.74) gives 2.52 → 3 and 7.48 → 7, so it becomes (1.5, 3.5).
            tmpAdaptPoint = New ISHPoint(System.Math.Round(tmpAdaptPoint.X / tGrid, 0) * tGrid, System.Math.Round(tmpAdaptPoint.Y / tGrid, 0) * tGrid)
            tSnapPoint = New ISHPoint(tmpAdaptPoint.X + doc.GridBasePoint.X, tmpAdaptPoint.Y + doc.GridBasePoint.Y)
            If tmpAcadVP IsNot Nothing Then
              tSnapPoint = Math.RotateVector(New ISHPoint(tmpAcadVP.RotationNullPoint.x, tmpAcadVP.RotationNullPoint.y), tSnapPoint, -doc.Rotation)
            End If

          End If

        End If

      End If

    End If

    Return tSnapPoint

  End Function

  ''' <summary>
  ''' Same grid rounding as in GetGripPointMoved, done in screen pixels. A grid base of (0, 0) is
  ''' used as a screen point without transforming it. tSnapPoint is the same object as point, so the
  ''' caller's point is changed too.
  ''' </summary>
  Private Function GetGridPointMoveScreen(doc As ISHGDocument, point As ISHPoint, icon As ISHGScriptIcon)

    Dim tSnapPoint As ISHPoint = point

    If (doc.SnapMode And ISHGDocument.SnapModes.SensitiveGrid) = ISHGDocument.SnapModes.SensitiveGrid Then

      Dim tGrid As Double = doc.TransformDist2d(doc.GridSpacing)

      Dim tmpScreenPoint As PointF = doc.TransformPointWithRotation(point)

      Dim tmpScreenGridBasePoint As PointF

      If doc.GridBasePoint.X = 0 AndAlso doc.GridBasePoint.Y = 0 Then
        tmpScreenGridBasePoint = doc.GridBasePoint.ToPointF
      Else
        tmpScreenGridBasePoint = doc.TransformPointWithRotation(doc.GridBasePoint)
      End If

      Dim tmpAdaptScreenPoint As New PointF(tmpScreenPoint.X - tmpScreenGridBasePoint.X, tmpScreenPoint.Y - tmpScreenGridBasePoint.Y)

      tmpAdaptScreenPoint = New PointF(CSng(System.Math.Round(tmpAdaptScreenPoint.X / tGrid, 0) * tGrid), CSng(System.Math.Round(tmpAdaptScreenPoint.Y / tGrid, 0) * tGrid))

      Dim tmpSnapPoint As ISHPoint = doc.TransformPointCAD_WithRotation(New PointF(tmpAdaptScreenPoint.X + tmpScreenGridBasePoint.X, tmpAdaptScreenPoint.Y + tmpScreenGridBasePoint.Y))

      tSnapPoint.X = tmpSnapPoint.X
      tSnapPoint.Y = tmpSnapPoint.Y

    End If

    Return tSnapPoint

  End Function

  ''' <summary>
  ''' Ends a drag. The snapped point is accepted only when it lies inside the room named in the
  ''' row's RKVIDRAUM; then it is saved and any rotation is committed. Otherwise the icon returns to
  ''' the grip's start point, the rotation is aborted, a message names the allowed room, and a
  ''' redraw is requested.
  ''' </summary>
  Public Overrides Sub MoveGripPointEnd(gripPoint As ISHGGripPoint, point As TORTERIOGeometrics.TORTERIOPoint, icon As ISHGScriptIcon)

    If icon?.Tag IsNot Nothing Then

      'ScriptIcon verschieben
      icon.X = point.X
      icon.Y = point.Y

      If TypeOf icon?.Tag Is TagDataGenericScript AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItem IsNot Nothing Then

        Dim tBaseInst As ISHGBase = CType(icon.Tag, TagDataGenericScript).PaletteItemInstance
        tBaseInst.X = point.X
        tBaseInst.Y = point.Y

      End If

      Dim tTagData As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

      Dim newPoint As ISHPoint = GetGripPointMoved(icon.Document, point, icon, True)

      Dim IsAbort As Boolean = False

      ' The room test runs on the snapped point, not the raw cursor point.
      If ucRaumZuwML.IsPointInRkvID(CurrentXMLDoc, tTagData.Row("RKVIDRAUM").ToString, newPoint, BLL.Common.ObjectKeyProvider.GewerkIds.Raum) Then

        BLL.FMBelegungLayer.UpdateAPPosition(m_ds, tTagData.PosUid, newPoint.X, newPoint.Y)


        If icon.InRotate Then

          icon.RotateEnd(False)

        End If

      Else

        ' The grip point is reset too, so the handle sits on the restored position.
        newPoint = gripPoint.MoveBasePoint

        gripPoint.X = gripPoint.MoveBasePoint.X

        gripPoint.Y = gripPoint.MoveBasePoint.Y

        IsAbort = True

        If icon.InRotate Then

          icon.RotateEnd(True)

        End If

        MsgBox(String.Format("Der Arbeitsplatz kann in diesem Raum nicht positioniert werden! {0} Er darf nur im Raum ""{1}"" positioniert werden.", vbNewLine, tTagData.Row("RKVIDRAUM").ToString), MsgBoxStyle.Exclamation, "Positionieren...")

      End If

      ' Icon and instance are set last, to either the accepted or the restored point.
      icon.X = newPoint.X
      icon.Y = newPoint.Y

      If tTagData.PaletteItemInstance IsNot Nothing Then

        tTagData.PaletteItemInstance.X = newPoint.X
        tTagData.PaletteItemInstance.Y = newPoint.Y

      End If

      If IsAbort Then

        icon.Document.NotifySubscribers(Nothing, New RequestRedrawEventArgs("Beleg_AP_ScriptIconHandler_MoveGripPointEnd"))

      End If

    End If

  End Sub

  ''' <summary>
  ''' Without a group instance, the rectangle stored by the last Draw is tested, edges included;
  ''' with one, the test is passed to the instance.
  ''' </summary>
  Public Overrides Function PointInObject(Point As TORTERIOGeometrics.TORTERIOPoint,
                                         icon As ISHGScriptIcon) As Boolean

    If icon.Tag IsNot Nothing Then

      Dim d As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

      If d.PaletteItemInstance Is Nothing Then

        Dim tagRect As RectangleF = CType(icon.Tag, TagDataGenericScript).Bounds


        Dim location As PointF = tagRect.Location
        Dim sz As New SizeF(tagRect.Width, tagRect.Height)
        Dim r As New RectangleF(location, sz)

        If (Point.X >= r.X) AndAlso Point.X <= (r.X + r.Width) AndAlso
           (Point.Y >= r.Y) AndAlso Point.Y <= (r.Y + r.Height) Then
          Return True

        Else

          Return False

        End If
      Else

        Return d.PaletteItemInstance.PointInObject(Point)

      End If

    End If


    Return False

  End Function

  Public Overrides Function PointOnObject(Point As TORTERIOGeometrics.TORTERIOPoint, icon As ISHGScriptIcon) As Integer
    ' Returns -1 for every point.
    Return -1
  End Function

  Public Overrides Sub PopulateSnapPoint(Point As TORTERIOGeometrics.TORTERIOPoint, icon As ISHGScriptIcon)
    ' Only icons with a group instance pass the call on; pin icons add nothing.
    If icon.Tag IsNot Nothing AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItemInstance IsNot Nothing AndAlso CType(icon.Tag, TagDataGenericScript).PaletteItemInstance.GraphObjectType = ISH2DEngine.GraphObjectType.gtGroupInstance Then
      CType(CType(icon.Tag, TagDataGenericScript).PaletteItemInstance, ISHGGroupInstance).PopulateSnapPoint(Point)

    End If
  End Sub


  ''' <summary>
  ''' Runs only when the icon has no grip point yet, so a repeated call does not select it twice.
  ''' The grip point is added only with write access and when grip points are shown; fixed-screen
  ''' icons get it at their screen point. The selection-changed notification is sent inside the
  ''' suspended section.
  ''' </summary>
  Public Overrides Sub SelectMe(icon As ISHGScriptIcon, Optional ByVal MultiSelect As Boolean = False)

    icon.Document.SuspendAE()

    If icon.Document.GripPoints.Item(icon.Name & "ICO_0") Is Nothing Then

      'GripPunkt anzeigen
      If m_AllowWrite AndAlso icon.ShowGripPoints Then

        If icon.FixedScreen Then

          icon.Document.GripPoints.Add(New ISHGGripPoint(New ISHPoint(icon.ScreenPoint.X, icon.ScreenPoint.Y, 0), icon.Document, -1, icon, Not icon.ShowGripPoints), icon.Name & "ICO_" & 0)
          DirectCast(icon.Document.GripPoints.Item(icon.Name & "ICO_" & 0), ISHGGripPoint).FixedScreen = icon.FixedScreen

        Else

          icon.Document.GripPoints.Add(New ISHGGripPoint(New ISHPoint(icon.X, icon.Y, 0), icon.Document, -1, icon, Not icon.ShowGripPoints), icon.Name & "ICO_" & 0)

        End If

      End If

      'Objekt markieren
      icon.Add2SelectedObject(icon, True, MultiSelect)

      icon.SetSelection(True)



      icon.Document.NotifySelectionChangedSubscribers()

    End If

    icon.Document.ResumeAE()

  End Sub

  Public Overrides Sub RotateDelta(icon As ISHGScriptIcon, radDegree As Double)

    ' The angle is passed on to the group instance unchanged; pin icons are not rotated here.
    Dim tagData As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

    If tagData IsNot Nothing AndAlso tagData.PaletteItemInstance IsNot Nothing Then

      tagData.PaletteItemInstance.RotateDelta(radDegree)

    End If

  End Sub

  ''' <summary>
  ''' Commits or aborts the instance rotation. When committed, it stores the instance rotation plus
  ''' the document rotation in degrees: 30° with a document rotation of π/6 gives 60.
  ''' </summary>
  Public Overrides Sub RotateEnd(icon As ISHGScriptIcon, abort As Boolean)

    Dim tagData As TagDataGenericScript = CType(icon.Tag, TagDataGenericScript)

    If tagData IsNot Nothing AndAlso tagData.PaletteItemInstance IsNot Nothing Then

      tagData.PaletteItemInstance.RotateEnd(abort)

      If Not abort Then

        BLL.FMBelegungLayer.UpdateAPPositionRot(m_ds, tagData.PosUid, tagData.PaletteItemInstance.Rotation + Math.RadToDegree(icon.Document.Rotation))

      End If

    End If

  End Sub

End Class
