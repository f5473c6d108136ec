''' <summary>
''' Splits a Competencia month into a date period that can cross two calendar months, and maps dates
''' inside it to day positions. Monta reads a yyyymm value and a cut-off day. It first clears every
''' field through Reset, then fills the start and end dates and up to two segments. The first
''' segment runs from the start day to the end of its month; the second runs from day 1 of the next
''' month to the cut-off day. GetIndice reads those fields, so its positions are only meaningful
''' after Monta has run.
''' </summary>
Class o77Periodo

  Const ctObj As String = "o77Periodo"
  ''' <summary>
  ''' Read as yyyymm: Monta takes the last two digits as the month and the first four as the year,
  ''' so 202403 gives March 2024.
  ''' </summary>
  Dim mCompetencia As Integer
  Dim mDataInicio As String = ""
  Dim mDataTermino As String = ""

  ''' <summary>
  ''' Segment 1 runs from mP1DiaInicio to the last day of mP1Mes/mP1Ano, and mP1NDias is its day
  ''' count.
  ''' </summary>
  Dim mP1DiaInicio As Short
  Dim mP1DiaFim As Short
  Dim mP1Mes As Short
  Dim mP1Ano As Short
  Dim mP1NDias As Short

  ''' <summary>
  ''' Segment 2 starts on day 1 of the month after segment 1 and ends on the cut-off day; all its
  ''' fields stay zero when the period fits in one month.
  ''' </summary>
  Dim mP2DiaInicio As Short
  Dim mP2DiaFim As Short
  Dim mP2Mes As Short
  Dim mP2Ano As Short
  Dim mP2NDias As Short
  ''' <summary>
  ''' Total of both segment lengths; zero means no period has been built yet.
  ''' </summary>
  Dim mNDias As Short

  Public ReadOnly Property Competencia() As Integer
    Get
      Competencia = mCompetencia
    End Get
  End Property

  Public Property DataInicio() As String
    Get
      DataInicio = mDataInicio
    End Get
    Set(ByVal Value As String)
      mDataInicio = Value
    End Set
  End Property

  Public Property DataTermino() As String
    Get
      DataTermino = mDataTermino
    End Get
    Set(ByVal Value As String)
      mDataTermino = Value
    End Set
  End Property

  Public ReadOnly Property P1DiaInicio() As Short
    Get
      P1DiaInicio = mP1DiaInicio
    End Get
  End Property

  Public ReadOnly Property P1DiaFim() As Short
    Get
      P1DiaFim = mP1DiaFim
    End Get
  End Property

  Public ReadOnly Property P1Mes() As Short
    Get
      P1Mes = mP1Mes
    End Get
  End Property

  Public ReadOnly Property P1Ano() As Short
    Get
      P1Ano = mP1Ano
    End Get
  End Property

  Public ReadOnly Property P1NDias() As Short
    Get
      P1NDias = mP1NDias
    End Get
  End Property

  Public ReadOnly Property P2DiaInicio() As Short
    Get
      P2DiaInicio = mP2DiaInicio
    End Get
  End Property

  Public ReadOnly Property P2DiaFim() As Short
    Get
      P2DiaFim = mP2DiaFim
    End Get
  End Property

  Public ReadOnly Property P2Mes() As Short
    Get
      P2Mes = mP2Mes
    End Get
  End Property

  Public ReadOnly Property P2Ano() As Short
    Get
      P2Ano = mP2Ano
    End Get
  End Property

  Public ReadOnly Property P2NDias() As Short
    Get
      P2NDias = mP2NDias
    End Get
  End Property

  Public ReadOnly Property NDias() As Short
    Get
      NDias = mNDias
    End Get
  End Property


  ''' <summary>
  ''' Returns the 1-based position of pData in the period, 0 for an empty or non-date string, and
  ''' -9999 when any step raises an error.
  ''' </summary>
  Public Function GetIndice(ByVal pData As String) As Short

    On Error GoTo TrataErro

    Dim mnIndice As Short

    mnIndice = 0

    If pData = "" Then
      GetIndice = 0
      Exit Function
    End If

    If Not CR77Lib.oLib.CR_fIsDate(pData) Then
      GetIndice = 0
      Exit Function
    End If

    ' A date before DataInicio leaves a negative difference, which is returned unchanged; the raw
    ' difference is also returned when NDias is zero.
    mnIndice = DateDiff("d", mDataInicio, pData)

    If mnIndice >= 0 Then
      If mNDias > 0 Then
        ' Dates in segment 1's month count from its start day: for the period 16/02/2024 to
        ' 15/03/2024, 20/02/2024 gives 20 - 16 + 1 = 5.
        If Month(CDate(pData)) = mP1Mes Then
          mnIndice = (Microsoft.VisualBasic.Day(CDate(pData)) - mP1DiaInicio) + 1
        Else
          ' Other months are offset by segment 1's length: in the same period 10/03/2024 gives 10
          ' + 14 = 24, the cut-off 15/03 gives 29, and any later day gives 30, one past the last
          ' position.
          If Day(CDate(pData)) = mP2NDias Then
            mnIndice = mP2NDias + mP1NDias
          ElseIf Day(CDate(pData)) > mP2NDias Then
            mnIndice = (mP2NDias + mP1NDias) + 1
          Else
            mnIndice = (Day(CDate(pData)) + mP1NDias)
          End If
        End If
      End If
    End If

    GetIndice = mnIndice
    Exit Function

TrataErro:
    GetIndice = -9999
    Exit Function

  End Function

  ''' <summary>
  ''' Rebuilds the period for pCompetencia, with pDiaPonto as the cut-off day; 0 keeps the whole
  ''' month, so 202403 gives 01/03/2024 to 31/03/2024 in one 31-day segment. With 202403 and cut-off
  ''' 30, the start day 31 is clamped to 29 February 2024, so segment 1 lasts one day.
  ''' </summary>
  Public Sub Monta(ByVal pCompetencia As Integer, ByVal pDiaPonto As Short)

    On Error GoTo TrataErro

1:  Dim nDiaInicio As Short
2:  Dim nMes As Short
3:  Dim nAno As Short

4:  Reset()

5:  mCompetencia = pCompetencia
6:  If mCompetencia = 0 Then
7:    Exit Sub
8:  End If

9:  nDiaInicio = pDiaPonto
10: nMes = Microsoft.VisualBasic.Right(mCompetencia, 2)
11: nAno = Microsoft.VisualBasic.Left(mCompetencia, 4)

12: If nMes > 12 Then
13:   Exit Sub
14: End If

15: If pDiaPonto > 0 Then
      'como o dia do ponto cai no mes anterior, primeiro, apura o mes e ano anterior.
16:   nMes = nMes - 1
17:   If nMes < 1 Then
18:     nMes = 12
19:     nAno = nAno - 1
20:   End If
21: End If

22: nDiaInicio = (nDiaInicio + 1)
23: If nDiaInicio > CR77Lib.oLib.CR_fUltimoDiaMes(nMes, nAno) Then
24:   nDiaInicio = CR77Lib.oLib.CR_fUltimoDiaMes(nMes, nAno)
25: End If

26: mDataInicio = VBLibrary.VB6Methods.Format6(nDiaInicio & "/" & nMes & "/" & nAno, "dd/mm/yyyy", FirstDayOfWeek.System, FirstWeekOfYear.System)
27: mDataTermino = DateAdd("m", 1, mDataInicio)
28: mDataTermino = DateAdd("d", -1, mDataTermino)
29: mDataTermino = VBLibrary.VB6Methods.Format6(mDataTermino, "dd/mm/yyyy", FirstDayOfWeek.System, FirstWeekOfYear.System)

    'monta o primeiro trecho do período 1 ------------------------------
30: mP1Ano = nAno
31: mP1Mes = nMes
32: mP1DiaInicio = nDiaInicio
33: mP1DiaFim = CR77Lib.oLib.CR_fUltimoDiaMes(mP1Mes, mP1Ano)
34: mP1NDias = (mP1DiaFim - mP1DiaInicio) + 1

    'monta o segundo trecho do período 1 ------------------------------
35: If nDiaInicio > 1 Then
36:   mP2DiaInicio = 1
37:   mP2DiaFim = pDiaPonto
38:   mP2Mes = nMes + 1
39:   mP2Ano = nAno
40:   If mP2Mes > 12 Then
41:     mP2Mes = 1
42:     mP2Ano = nAno + 1
43:   End If
      ' Clamps the cut-off to the month's length: 202402 with cut-off 30 gives segment 2 from 1 to
      ' 29 February 2024.
      If mP2DiaFim > CR77Lib.oLib.CR_fUltimoDiaMes(mP2Mes, mP2Ano) Then
        mP2DiaFim = CR77Lib.oLib.CR_fUltimoDiaMes(mP2Mes, mP2Ano)
      End If
      ' Rebuilds the end date from segment 2, replacing the value derived by adding one month to
      ' the start.
      mDataTermino = VBLibrary.VB6Methods.Format6(mP2DiaFim & "/" & mP2Mes & "/" & mP2Ano, "dd/mm/yyyy", FirstDayOfWeek.System, FirstWeekOfYear.System)

44:   mP2NDias = mP2DiaFim
45: Else
      'nao tem uma segunda parte
46:   mP2DiaInicio = 0
47:   mP2DiaFim = 0
48:   mP2Mes = 0
49:   mP2Ano = 0
50:   mP2NDias = 0
51: End If

52: mNDias = mP1NDias + mP2NDias

Fim:
    Exit Sub

TrataErro:
    ' Erl adds the label of the failing statement to the message. Resume Fim then leaves without
    ' rethrowing, keeping any fields set before the failure.
    CR77Lib.CR_s77ExibeMsg(Err, "oPeriodo.Monta: " & Erl())
    Resume Fim
    Resume
  End Sub

  ''' <summary>
  ''' Clears every derived field, so an early exit from Monta leaves no values from an earlier call;
  ''' Monta sets mCompetencia itself.
  ''' </summary>
  Private Sub Reset()

    mDataInicio = ""
    mDataTermino = ""

    mP1DiaInicio = 0
    mP1DiaFim = 0
    mP1Mes = 0
    mP1Ano = 0
    mP1NDias = 0

    mP2DiaInicio = 0
    mP2DiaFim = 0
    mP2Mes = 0
    mP2Ano = 0
    mP2NDias = 0

    mNDias = 0
  End Sub


End Class
