' HealthCounter describes one row of a health display: either a header row holding only text, or a
' Windows performance counter identified by category, counter and instance, with optional gauge
' limits for a graph. HealthCntrsCollection is a typed list of these rows that can be searched by
' position or by display text. To read a counter, call firstSample and then getResult; the result
' is calculated from the two samples. Any exception is stored as ErrorMessage instead of being
' thrown, and getResult then sets Result to 0. Header rows skip all sampling. Title and
' ResultString turn the stored values into text through the two format strings.
Imports System.ComponentModel
Imports System.Web.UI.WebControls


''' <summary>
''' Keeps only HealthCounter items; each member passes straight through to the untyped List
''' inherited from CollectionBase.
''' </summary>
Public Class HealthCntrsCollection
  Inherits CollectionBase
  Public Function Add(ByVal value As HealthCounter) As Integer
    Return Me.List.Add(value)
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal value As HealthCounter)
    Me.List.Insert(index, value)
  End Sub

  Public Sub Remove(ByVal value As HealthCounter)
    Me.List.Remove(value)
  End Sub

  Public Function Contains(ByVal value As HealthCounter) As Boolean
    Return Me.List.Contains(value)
  End Function

  Public Sub CopyTo(ByVal array() As HealthCounter, ByVal index As Integer)
    Me.List.CopyTo(array, index)
  End Sub

  ''' <summary>
  ''' An Integer argument is returned unchanged. A String is compared with each item's ToString,
  ''' which is the header text or the Title, and the first match wins; no match gives -1, and any
  ''' other type throws.
  ''' </summary>
  Public Function IndexOf(ByVal value As [Object]) As Integer
    If TypeOf value Is Integer Then
      Return CInt(value)
    ElseIf TypeOf value Is [String] Then
      Dim i As Integer
      For i = 0 To Me.Count - 1
        If Me.List.Item(i).ToString = value.ToString Then
          Return i
        End If
      Next i
      Return -1
    Else
      Throw New System.ArgumentException _
        ("Only a string or an integer is permitted for the indexer.")
    End If
  End Function

  Public Default Property Item(ByVal index As Integer) As HealthCounter
    Get
      ' The cast throws if something other than a HealthCounter reached the list through the
      ' untyped interface.
      Item = CType(Me.List.Item(index), HealthCounter)
    End Get
    Set(ByVal Value As HealthCounter)
      Me.List.Item(index) = Value
    End Set
  End Property
End Class

' class HealthCounter
Public Class HealthCounter
  ''' <summary>
  ''' Created on the first firstSample call and reused by later ones; GetHelp disposes it and
  ''' replaces it.
  ''' </summary>
  Private cntr As PerformanceCounter
  'number formats and qunatitites
  'defines a graph value in series
  'a graph series consists of:
  ' Bias - adjust graph value
  ' MaxValue - full scale
  ' YellowValue - warning gauge 
  ' RedValue - danger gauge
  ' ResultString - String with formatting of numbers
  ' NameFormat - Controls counter name formatting

  Private nbrFormat As String = "{0}" ' formating numbers
  ''' <summary>
  ''' Title fills {0} with the category, {1} with the counter and {2} with the instance.
  ''' </summary>
  Private nmFormat As String = "{0}: {1} ({2})"  ' formatting counter name


  ' calculating counter value
  Private hlp As String = ""
  Private shGraph As Boolean
  ''' <summary>
  ''' sample1 comes from firstSample and sample2 from getResult, both from the same cntr, so
  ''' CounterSample.Calculate can compare them.
  ''' </summary>
  Private sample1 As CounterSample
  Private sample2 As CounterSample
  Private mVal As Double
  Private yVal As Double
  Private rVal As Double
  ''' <summary>
  ''' Cleared at the start of firstSample; while it is set, getResult takes no second sample and
  ''' sets Result to 0.
  ''' </summary>
  Private errMsg As String = Nothing
  Private rslt As Double = 0
  'incoming constructor parameters


  Private ctgName As String
  Private cntrName As String
  Private instName As String
  'header options
  Private txt As String = Nothing
  Private isHdr As Boolean = False
  Private hdrCls As String = Nothing
  Private hdrAlign As HorizontalAlign = HorizontalAlign.Center

  Public Sub New()

  End Sub
  ''' <summary>
  ''' Header row: only the text is set, and every sampling method returns at once.
  ''' </summary>
  Public Sub New(ByVal txt As String)
    Me.isHdr = True
    Me.txt = txt
  End Sub
  ''' <summary>
  ''' Row without a graph: MaxValue, YellowValue and RedValue are zero and ShowGraph is off.
  ''' </summary>
  Public Sub New(ByVal categoryName As String, ByVal counterName As String, _
                 ByVal instanceName As String, ByVal numbFormat As String)
    Me.isHdr = False
    Me.ctgName = categoryName
    Me.cntrName = counterName
    Me.instName = instanceName
    Me.mVal = 0
    Me.yVal = 0
    Me.rVal = 0
    Me.nbrFormat = numbFormat
    Me.shGraph = False
  End Sub
  ''' <summary>
  ''' Graph row: isHdr keeps its default of False and ShowGraph is turned on.
  ''' </summary>
  Public Sub New(ByVal categoryName As String, ByVal counterName As String, _
                 ByVal instanceName As String, _
                 ByVal maxVal As Double, _
                 ByVal yellowVal As Double, _
                 ByVal redVal As Double, ByVal numbFormat As String)
    Me.ctgName = categoryName
    Me.cntrName = counterName
    Me.instName = instanceName
    Me.mVal = maxVal
    Me.yVal = yellowVal
    Me.rVal = redVal
    Me.nbrFormat = numbFormat
    Me.shGraph = True
  End Sub

  Public Property HeaderText() As String
    Get
      Return Me.txt
    End Get
    Set(ByVal Value As String)
      Me.txt = Value
    End Set
  End Property

  Public Property IsHeader() As Boolean
    Get
      Return Me.isHdr
    End Get
    Set(ByVal Value As Boolean)
      Me.isHdr = Value
    End Set
  End Property

  Public Property HeaderCssClass() As String
    Get
      Return Me.hdrCls
    End Get
    Set(ByVal Value As String)
      Me.hdrCls = Value
    End Set
  End Property

  Public Property HeaderAllign() As HorizontalAlign
    Get
      Return Me.hdrAlign
    End Get
    Set(ByVal Value As HorizontalAlign)
      Me.hdrAlign = Value
    End Set
  End Property

  Public Property CategoryName() As String
    Get
      Return Me.ctgName
    End Get
    Set(ByVal Value As String)
      Me.ctgName = Value
    End Set
  End Property

  Public Property ShowGraph() As Boolean
    Get
      Return Me.shGraph
    End Get
    Set(ByVal Value As Boolean)
      Me.shGraph = Value
    End Set
  End Property
  Public Property CounterName() As String
    Get
      Return Me.cntrName
    End Get
    Set(ByVal Value As String)
      Me.cntrName = Value
    End Set
  End Property
  Public Property InstanceName() As String
    Get
      Return Me.instName
    End Get
    Set(ByVal Value As String)
      Me.instName = Value
    End Set
  End Property
  Public Property CounterHelp() As String
    Get
      Return Me.hlp
    End Get
    Set(ByVal Value As String)
      Me.hlp = Value
    End Set
  End Property
  'gauge parameters
  Public Property MaxValue() As Single
    Get
      ' The field is a Double but the property is a Single, so values are narrowed when read and
      ' widened when written.
      Return Me.mVal
    End Get
    Set(ByVal Value As Single)
      Me.mVal = Value
    End Set
  End Property

  Public Property YellowValue() As Single
    Get
      Return Me.yVal
    End Get
    Set(ByVal Value As Single)
      Me.yVal = Value
    End Set
  End Property

  Public Property RedValue() As Single
    Get
      Return Me.rVal
    End Get
    Set(ByVal Value As Single)
      Me.rVal = Value
    End Set
  End Property


  Public Property NumbersFormat() As String
    Get
      Return Me.nbrFormat
    End Get
    Set(ByVal Value As String)
      Me.nbrFormat = Value
    End Set
  End Property

  Public Property NameFormat() As String
    Get
      Return Me.nmFormat
    End Get
    Set(ByVal Value As String)
      Me.nmFormat = Value
    End Set
  End Property

  ''' <summary>
  ''' Copies only the settings. The copy gets no counter, samples, Result or ErrorMessage, so it
  ''' must be sampled again. A header copy keeps its text, CSS class and alignment.
  ''' </summary>
  Friend Function MakeCopy() As HealthCounter
    Dim copy As HealthCounter
    If Me.isHdr Then
      'create a header counter
      copy = New HealthCounter(Me.txt)
      copy.HeaderCssClass = Me.HeaderCssClass
      copy.HeaderAllign = Me.HeaderAllign
    Else
      ' Minumum needed to define a graph series:
      ' Category, Counter, Instance, and Max, Yellow and Red values
      copy = New HealthCounter(Me.ctgName, Me.cntrName, Me.instName, Me.mVal, Me.yVal, Me.rVal, Me.nbrFormat)
      ' copy the rest
      copy.ShowGraph = Me.shGraph
      copy.CounterHelp = Me.hlp
      copy.NameFormat = Me.nmFormat
    End If
    Return copy
  End Function

  Public Property Result() As Double
    Get
      Return Me.rslt
    End Get
    Set(ByVal Value As Double)
      Me.rslt = Value
    End Set
  End Property

  Public ReadOnly Property ErrorMessage() As String
    Get
      Return Me.errMsg
    End Get
  End Property

  <Browsable(False), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Overloads ReadOnly Property Title() As String
    Get
      ' With the default format, "Processor", "% Processor Time" and "_Total" give "Processor: %
      ' Processor Time (_Total)".
      Return String.Format(Me.nmFormat, Me.ctgName, _
                           Me.cntrName, Me.instName)
    End Get
  End Property

  <Browsable(False), _
   DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
   Public ReadOnly Property ResultString() As String
    Get
      ' The format can use {0} for the result, {1} for the max, {2} for the yellow value and {3}
      ' for the red value. For example, "{0:F1} of {1}" with a result of 42.37 and a max of 100
      ' gives "42.4 of 100".
      Return String.Format(Me.nbrFormat, Me.rslt, Me.mVal, Me.yVal, Me.rVal)
    End Get
  End Property

  ''' <summary>
  ''' Returns the text that IndexOf compares against when it is given a string.
  ''' </summary>
  Public Overrides Function ToString() As String
    If Me.isHdr Then
      Return Me.txt
    Else
      Return Me.Title
    End If
  End Function

  ''' <summary>
  ''' Takes the first half of a reading; the help text is read at the same time, and an empty string
  ''' stands in for a missing one.
  ''' </summary>
  Public Sub firstSample(ByVal machineName As String)
    Me.errMsg = Nothing
    If Me.isHdr Then Exit Sub
    Try
      If Me.cntr Is Nothing Then
      ' Connects to the named machine; a failure here is caught below and stored in errMsg.
      Me.cntr = New PerformanceCounter(Me.ctgName, _
                                       Me.cntrName, Me.instName, machineName)
      End If

      ' Rate counters need a later second sample, so this one is stored raw until getResult.
      Me.sample1 = cntr.NextSample
      If Me.cntr.CounterHelp Is Nothing Then
        Me.hlp = ""
      Else
        Me.hlp = Me.cntr.CounterHelp
      End If

    Catch ex As Exception
      Me.errMsg = ex.Message
    End Try

  End Sub

  Friend Function getInstances(ByVal machineName As String) As String()
    Dim names() As String
    ' Exit Function returns Nothing, and so does a failure below, because names is then never
    ' assigned.
    If Me.isHdr Then Exit Function
    Try
      Dim c As New PerformanceCounterCategory(Me.ctgName, machineName)
      names = c.GetInstanceNames()
    Catch ex As Exception

    End Try
    Return names
  End Function

  ''' <summary>
  ''' Call this after firstSample. Any error, left by firstSample or in the second sample, makes the result 0.
  ''' </summary>
  Public Sub getResult()
    ' Header rows keep whatever Result already holds.
    If Me.isHdr Then Exit Sub
    If Me.errMsg Is Nothing Then
      Try
        ' For rate counters, the time between firstSample and this call is the interval the value
        ' is averaged over.
        Me.sample2 = Me.cntr.NextSample
        Me.Result = CounterSample.Calculate(Me.sample1, Me.sample2)
      Catch ex As Exception
        Me.errMsg = ex.Message
        ' A failed second sample records its message and reports 0, the same as a failure left by
        ' firstSample.
        Me.Result = 0
      End Try

    Else
      Me.Result = 0
    End If
  End Sub

  ''' <summary>
  ''' Replaces any open counter with a new one on machineName, which firstSample will then reuse;
  ''' errors are ignored, so hlp stays Nothing when the counter cannot be reached.
  ''' </summary>
  Public Sub GetHelp(ByVal machineName As String)
    Me.hlp = Nothing
    If Me.isHdr Then Exit Sub
    Try
      If Me.cntr IsNot Nothing Then
        Me.cntr.Dispose()
        Me.cntr = Nothing
      End If
      Me.cntr = New PerformanceCounter(Me.ctgName, _
                                       Me.cntrName, Me.instName, machineName)
      If Me.cntr Is Nothing Then
        hlp = Nothing
      Else
        hlp = Me.cntr.CounterHelp
      End If
    Catch ex As Exception

    End Try
  End Sub

End Class 'class HealthCounter
