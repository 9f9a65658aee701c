' Sorts PanelType values into families and answers questions about how panels behave. SuperType is
' the central mapping, and most predicates here call it, so a PanelType missing from its Select
' Case makes them throw NotImplementedException. DefaultPanelType goes the other way: for each
' listed supertype, SuperType(DefaultPanelType(s)) gives s back. The remaining helpers compare
' PanelType values directly.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDePanelType
   <Extension()> Public Function EsVelocimetro(tipo As PanelType) As Boolean
      Return tipo.SuperType = PanelSuperType.Gauge
   End Function

   <Extension()> Public Function EsTabla(tipo As PanelType) As Boolean
      Return tipo.SuperType = PanelSuperType.Table
   End Function

   ''' <summary>
   ''' Gauge, Table, Map, Selector, Scheduler and Undefined panels are not charts here.
   ''' </summary>
   <Extension()> Public Function EsGrafico(tipo As PanelType) As Boolean
      Dim tiposDeGrafico = {
         PanelSuperType.Area, PanelSuperType.Bar, PanelSuperType.Line, PanelSuperType.Pie,
         PanelSuperType.PointsXY, PanelSuperType.Funnel, PanelSuperType.Stock}

      Return tiposDeGrafico.Contains(tipo.SuperType)
   End Function

   <Extension()> Public Function EsDeDispersion(tipo As PanelType) As Boolean
      ' Compares panel types directly, picking the same two members that SuperType groups as
      ' PointsXY.
      Return tipo = PanelType.PointsXY Or tipo = PanelType.Bubble
   End Function

   <Extension()> Public Function EsDeStock(tipo As PanelType) As Boolean
      Return tipo = PanelType.Stock Or tipo = PanelType.CandleStick
   End Function

   <Extension()> Public Function EsMapa(tipo As PanelType) As Boolean
      Return tipo.SuperType = PanelSuperType.Map
   End Function

   ''' <summary>
   ''' Only PointsXY and Stock panels refuse to swap arguments; every other supertype, Undefined
   ''' included, allows it.
   ''' </summary>
   <Extension()> Public Function PermiteIntercambiarArgumentos(tipo As PanelType) As Boolean
      Return tipo.SuperType <> PanelSuperType.PointsXY AndAlso Not tipo.SuperType = PanelSuperType.Stock
   End Function

   <Extension()> Public Function EsDeEjes(tipo As PanelType) As Boolean
      Return {PanelSuperType.Area, PanelSuperType.Bar, PanelSuperType.Line}.Contains(tipo.SuperType)
   End Function

   ''' <summary>
   ''' A funnel inverts the stored flag, so Funnel with False gives True; every other type returns
   ''' the flag unchanged.
   ''' </summary>
   <Extension()> Public Function SentidoRealArgumentosIntercambiados(tipo As PanelType, argumentosIntercambiados As Boolean) As Boolean
      If tipo = PanelType.Funnel Then
         Return Not argumentosIntercambiados
      Else
         Return argumentosIntercambiados
      End If
   End Function

   ''' <summary>
   ''' A non-gauge type falls to Case Else and gets the full-circle shape, the same as
   ''' GaugeFullCircle.
   ''' </summary>
   <Extension()> Public Function FormaVelocimetro(tipo As PanelType) As AngulosVelocimetro
      Select Case tipo
         Case PanelType.GaugeLeft
            Return AngulosVelocimetro.AngulosCuartoIzquierda
         Case PanelType.GaugeRight
            Return AngulosVelocimetro.AngulosCuartoDerecha
         Case PanelType.GaugeSemiCircle
            Return AngulosVelocimetro.AngulosSemicircular
         Case PanelType.GaugeFullCircle
            Return AngulosVelocimetro.AngulosCircular
         Case PanelType.GaugeCar
            Return AngulosVelocimetro.AngulosCoche
         Case Else
            Return AngulosVelocimetro.AngulosCircular
      End Select
   End Function

   <Extension()> Public Function SuperType(tipo As PanelType) As PanelSuperType
      Select Case tipo
         Case PanelType.Table, PanelType.DynamicTable, PanelType.PivotTable, PanelType.HierarchicalTable, PanelType.CardView
            Return PanelSuperType.Table
         Case PanelType.Bars, PanelType.BarsStacked, PanelType.BarsFullStacked, PanelType.BarsHorizontal, PanelType.BarsHorizontalStacked, PanelType.BarsHorizontalFullStacked
            Return PanelSuperType.Bar
         Case PanelType.Areas, PanelType.AreasStacked, PanelType.AreasFullStacked, PanelType.AreasCorved, PanelType.AreasCorvedStacked, PanelType.AreasCorvedFullStacked, PanelType.AreasStep
            Return PanelSuperType.Area
         Case PanelType.Line, PanelType.LineCorved, PanelType.LineStep
            Return PanelSuperType.Line
         Case PanelType.Pie, PanelType.Donut, PanelType.NestedDonut
            Return PanelSuperType.Pie
         Case PanelType.PointsXY, PanelType.Bubble
            Return PanelSuperType.PointsXY
         Case PanelType.GaugeLeft, PanelType.GaugeRight, PanelType.GaugeSemiCircle, PanelType.GaugeFullCircle, PanelType.GaugeCar
            Return PanelSuperType.Gauge
         Case PanelType.Funnel
            Return PanelSuperType.Funnel
         Case PanelType.Stock, PanelType.CandleStick
            Return PanelSuperType.Stock
         Case PanelType.MapCircular, PanelType.MapColorized, PanelType.TreeMap
            Return PanelSuperType.Map
         Case PanelType.DateSelector
            Return PanelSuperType.Selector
         Case PanelType.Scheduler
            Return PanelSuperType.Scheduler
         Case PanelType.Undefined
            Return PanelSuperType.Undefined
         Case Else
            Throw New NotImplementedException
      End Select
   End Function

   ''' <summary>
   ''' Each supertype maps to a representative panel type, for example Gauge to GaugeCar and Map to
   ''' MapCircular.
   ''' </summary>
   <Extension()> Public Function DefaultPanelType(superTipo As PanelSuperType) As PanelType
      Select Case superTipo
         Case PanelSuperType.Area
            Return PanelType.Areas
         Case PanelSuperType.Bar
            Return PanelType.Bars
         Case PanelSuperType.Gauge
            Return PanelType.GaugeCar
         Case PanelSuperType.Line
            Return PanelType.Line
         Case PanelSuperType.Pie
            Return PanelType.Pie
         Case PanelSuperType.PointsXY
            Return PanelType.PointsXY
         Case PanelSuperType.Table
            Return PanelType.Table
         Case PanelSuperType.Funnel
            Return PanelType.Funnel
         Case PanelSuperType.Stock
            Return PanelType.Stock
         Case PanelSuperType.Map
            Return PanelType.MapCircular
         Case PanelSuperType.Selector
            Return PanelType.DateSelector
         Case PanelSuperType.Scheduler
            Return PanelType.Scheduler
         Case PanelSuperType.Undefined
            Return PanelType.Undefined
         Case Else
            Throw New NotImplementedException
      End Select
   End Function

End Module
