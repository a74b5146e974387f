Option Strict Off
Option Explicit On

Imports System.IO
Imports interop

Partial Public Class IPROSteelStairs

#Region "Proprietà"

#Region "declaration"

    'Lunghezza della scala
    'Altezza della scala
    'Angolo di inclinazione della scala
    'Larghezza della scala

    'Nome del modello della lamiera laterale della scala
    'Nome del modello del pianerottolo

    'Variabile che indica se è stato inserito il pianerottolo
    'Profondità del pianerottolo
    'Spessore del pianerottolo
    'Larghezza del pianerottolo
    'Tipo del pianerottolo
    'Shape dei sottoelementi del pianerottolo
    'Elemento Assembly del pianerottolo
    'Offset del pianerottolo
    'Posizione dell'offset del pianerottolo
    'Variabile che indica se bisogna posizionare l'ultimo gradino per il pianerottolo

    'Norma di riferimento per i profili
    'Identificativo della norma di riferimento per il profilo
    'File dati di lavoro
    'Measure da associare all'oggetto creato
    'Caratteristiche tecniche dell'oggetto. m_strMaterial contiene lo stesso valore descrittivo del campo di testo
    'profile material all'interno della form iconparam
    'Libreria dell'utente
    'Tipo di piazzamento del singolo profilo
    'Variabile usata per discriminare tra l'inserimento del profilo sulla lamiera destra o sinistra
    'Variabile con il nome del modello dello SCALINO
    'Variabile che contiene un elemento di uno scalino
    'Profondità di uno scalino
    'Spessore di uno scalino
    'Distanza Verticale dello scalino dalla lamiera
    'Distanza Normale dello scalino dalla lamiera
    'Distanza dello scalino dal bordo esterno
    'Array di steps della scalinata

    'Oggetto IPROSteels che contine il profilo sulla parte Sinistra
    'Oggetto IPROSteels che contine il profilo sulla parte Destra

    'Altezza della lamiera
    'Larghezza della lamiera
    'Spessore della lamiera
    'Valore del bordo della lamiera
    'Variabile che indica se è una lamiera frontale o no
    'Elemento Lamiera SX
    'Elemento Lamiera DX

    'Numero di scalini sulla scala
    'Altezza della singola pedata

    'decido se il numero di scalini di cui è composta la scala è impostato a mano utente

    'Salvo il nome del singolo scalino per capire quando lo hanno cambiato dalla finestra dati in basso

#End Region

#End Region

    ''' <summary>
    ''' Places the landing, marks the side profiles as right or left, rebuilds the steps to fill the
    ''' height, then saves the settings and refreshes the holes.
    ''' </summary>
    Public Sub PlaceStepsOnStairs()
        'Posiziono gli elementi del pianerottolo
        PlaceLandingSteelElements()

        If Not m_cIPROSteelRight Is Nothing Then
            Dim cIZPart As ICApiIronCAD.IZPart = m_cIPROSteelRight.IZElementPart
            ' The suffix is added only when missing, so repeated runs don't stack " (R) (R)".
            If Not cIZPart.BOMPartNumber.EndsWith(" (R)") Then
                cIZPart.BOMPartNumber = cIZPart.BOMPartNumber & " (R)"
            End If
        End If
        If Not m_cIPROSteelLeft Is Nothing Then
            Dim cIZPart As ICApiIronCAD.IZPart = m_cIPROSteelLeft.IZElementPart
            ' The same rule as for the right side: " (L)" is appended once only.
            If Not cIZPart.BOMPartNumber.EndsWith(" (L)") Then
                cIZPart.BOMPartNumber = cIZPart.BOMPartNumber & " (L)"
            End If
        End If


        ' An empty previous name means a first run, so nothing is removed. A changed step model
        ' removes every placed step and the template, so that CreateStep rebuilds them from the
        ' new name.
        If m_strPreviousStep <> "" Then
            If m_strPreviousStep <> m_strModelStepName Then
                'se qualcuno ha cambiato il nome dello step, uso il nuovo nome, io lo memorizzo
                If Not m_cIZSteps Is Nothing Then
                    For ii As Integer = m_cIZSteps.Length - 1 To 0 Step -1
                        Dim cIZEl As ICApiIronCAD.IZElement = m_cIZSteps(ii)
                        Try
                            cIZEl.RemoveEx(False)
                        Catch ex As Exception
                        End Try

                        ' The slot is cleared even when the removal fails, so the loop below
                        ' copies a fresh step into it.
                        m_cIZSteps(ii) = Nothing
                    Next
                Else
                    Try
                        ' With no step array, only the template exists, so only the template is
                        ' removed.
                        m_cIZStepElement.RemoveEx(False)
                    Catch ex As Exception

                    End Try
                End If
                m_cIZStepElement = Nothing
            End If
        End If
        m_strPreviousStep = m_strModelStepName

        If m_cIZStepElement Is Nothing Then
            CreateStep()
            ' The fresh template always goes into slot 0, and copies are taken from it.
            If Not m_cIZSteps Is Nothing Then m_cIZSteps(0) = m_cIZStepElement
        End If


        'ottengo lo spazio che devo riempire di gradini
        Dim dblActualOffsetDist As Double = m_dblStepOffsetDist / Math.Cos(m_dblStairsAngle * Math.PI / 180.0)

        'in base allo spazio dovrei inserire una riga di scalini
        'vedo se posso piazzare un gradino anche sopra al pianerottolo (cosa che di norma non si fa....)
        Dim bPlacOnLanding As Boolean = True
        'in base al piazzamento del pianerottolo e alla regola calcolo la pedata
        Dim dblCalcoClimb As Double = m_dblClimbing 'pedata di default
        ' The usable height subtracts the edge offset taken along the slope. An offset of 100 at
        ' 60° counts as 100 / cos 60° = 200, so a 3000 stair leaves 2800.
        Dim dblCalcoHeight As Double = m_dblStairsHeight - dblActualOffsetDist
        'se non ho specificato il numero di scalini, verifico se il numero calcolato si divide giusto
        'oppure mi devo aumentare l'altezza
        Dim iCalcoSteps As Integer = 0

        If m_bNumStepSetByUser = False Then 'se non voglio specificare il numero precisio dei gradini
            ' Without a user count, the climb is stretched so whole steps fill the height exactly.
            ' For 2800 usable with a 180 climb, Int gives 15, and the climb becomes 2800/15 ≈
            ' 186.67, so 15 × 186.67 = 2800.
            iCalcoSteps = CInt(Int(dblCalcoHeight / m_dblClimbing)) ' Int tronca al numero interopre più piccolo
            ' A height below one climb still gets two slots, which split the whole height: 100
            ' high with a 180 climb gives a climb of 50.
            If iCalcoSteps = 0 Then iCalcoSteps = 2
            'ritocco del climbing
            dblCalcoClimb = dblCalcoHeight / iCalcoSteps

            ' Without a landing the top slot is the arrival level, so no step is placed there.
            If m_bPlaceLanding = False Then
                iCalcoSteps -= 1
                bPlacOnLanding = False
            Else
                ' Only a HalfTurn landing with DontPlaceLastStep drops the top step; every other
                ' landing type keeps a step on the landing level.
                Select Case CType(m_iLandingType, SteelStairsLandingType)
                    Case SteelStairsLandingType.HalfTurn
                        If m_bLandingDontPlaceLastStep = True Then
                            iCalcoSteps -= 1
                            bPlacOnLanding = False
                        End If
                    Case Else
                        'lo consento
                End Select
            End If
        Else 'se voglio sepcificare il numero di scalini in maniera puntuale
            ' The user count excludes the top level, so one slot is added before dividing. Ten
            ' steps on 2800 give 11 slots of about 254.5, and the top slot is dropped again when
            ' there is no landing.
            iCalcoSteps = m_iStepNumber + 1 'numero di gradini dettato dall'utente + ultimo gradino
            dblCalcoClimb = dblCalcoHeight / iCalcoSteps
            If m_bPlaceLanding = False Then
                iCalcoSteps -= 1
                bPlacOnLanding = False
            End If
        End If

        'per ora piazzo un solo gradino, sul pianerottolo non lo piazzo di norma
        'Se non c'è la gradinata partendo da terra piazzo il primo gradino
        'Se non c'è la mezza rampa partendo dalla terra, piazzo comunque il primo gradino
        'se al posto del pianerottolo si vuole piazzare uno scalino non mi cambia nulla
        Dim iSave As Integer = m_iPosition
        'se sono in autosteps
        If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing And
            m_cIZLateralDx Is Nothing And m_cIZLateralSx Is Nothing Then
            ' With no side profiles and no lateral plates, the steps are centred. The user's
            ' position is kept in iSave and put back after placing.
            m_iPosition = SteelStairsStepPosition.Center
        End If
        'se da regola non si devono piazzare gradini sul pianerottolo 
        Dim bExistLastStepModel As Boolean = False
        ' The _Last model is looked up only when a step goes on the top level.
        If bPlacOnLanding = True Then
            If ExistLastStepModel() Then
                bExistLastStepModel = True
            End If
        End If


        If m_cIZSteps Is Nothing Then
            ' ReDim Preserve on an array that is still Nothing creates it with iCalcoSteps slots;
            ' slot 0 receives the template. With no slots the array stays Nothing.
            If iCalcoSteps > 0 Then
                ReDim Preserve m_cIZSteps(iCalcoSteps - 1)
                m_cIZSteps(0) = m_cIZStepElement
            End If
        Else
            ' Growing keeps the steps already placed. The new slots are Nothing and are filled by
            ' the copy loop.
            If iCalcoSteps > m_cIZSteps.Length Then ReDim Preserve m_cIZSteps(iCalcoSteps - 1)
            'se ho un vettore di step già piazzato "in eccesso", cioè ho diminuito il numero di gradini
            If iCalcoSteps < m_cIZSteps.Length Then
                ' When the count has dropped, the surplus steps are removed from the top down.
                ' Failures are ignored and the slots are cleared anyway.
                For iii As Integer = m_cIZSteps.Length - 1 To iCalcoSteps Step -1
                    Dim cIZEl As ICApiIronCAD.IZElement = m_cIZSteps(iii)
                    If Not cIZEl Is Nothing Then
                        Try
                            cIZEl.RemoveEx(False)
                        Catch ex As Exception
                        End Try
                    End If
                    m_cIZSteps(iii) = Nothing
                Next
                ' With no steps left the template in slot 0 went too, so the next run creates it anew.
                If iCalcoSteps = 0 Then m_cIZStepElement = Nothing
            End If

            If bExistLastStepModel = True Then
                ' This removes only the highest step already in place, never slot 0, which holds
                ' the template. The last slot is then rebuilt from the _Last model, and any lower
                ' slot emptied here is refilled by the copy loop below.
                For iii As Integer = m_cIZSteps.Length - 1 To 1 Step -1
                    Dim cIZEl As ICApiIronCAD.IZElement = m_cIZSteps(iii)
                    If Not cIZEl Is Nothing Then
                        Try
                            cIZEl.RemoveEx(False)
                        Catch ex As Exception
                        End Try

                        m_cIZSteps(iii) = Nothing
                        Exit For 'esco appena trovo uno step
                    End If
                Next
            End If
        End If
        'qua dovrei avere una scala senza steps
        'devo ciclare su tutti i gradini e piazzarli con l'offset di pedata

        For iiw As Integer = 0 To iCalcoSteps - 1
            Dim cCopyEl As ICApiIronCAD.IZElement
            If iiw = iCalcoSteps - 1 Then
                If bExistLastStepModel = True Then
                    ' CreateStep works on m_strModelStepName and m_cIZStepElement. They are
                    ' switched to the _Last model and restored afterwards, so later copies still
                    ' come from the ordinary step.
                    Dim m_strTmpModelStepName As String = m_strModelStepName
                    Dim m_cIZTmpStepElement As ICApiIronCAD.IZElement = m_cIZStepElement
                    m_strModelStepName += "_Last"
                    'creo l'elemento
                    CreateStep()
                    m_cIZSteps(iiw) = m_cIZStepElement
                    'ri-assegno gli elementi
                    m_strModelStepName = m_strTmpModelStepName
                    m_cIZStepElement = m_cIZTmpStepElement
                Else 'creo una copia dell'ultimo modello piazzato
                    If m_cIZSteps(iiw) Is Nothing Then
                        m_cIZSteps(iiw) = CopyStepElement()
                    End If
                End If
            Else
                'creo una copia dell'ultimo modello piazzato
                If m_cIZSteps(iiw) Is Nothing Then
                    m_cIZSteps(iiw) = CopyStepElement()
                End If
            End If
            ' Any slot still empty, including a top slot the _Last model did not fill, gets a copy
            ' of the ordinary step.
            If m_cIZSteps(iiw) Is Nothing Then
                m_cIZSteps(iiw) = CopyStepElement()
            End If

            'piazzo il singolo elemento
            cCopyEl = m_cIZSteps(iiw)
            If Not cCopyEl Is Nothing Then
                ' Step iiw sits (iiw + 1) climbs up, so the first step is one climb above the
                ' start. With 14 steps of 186.67, the top one sits at 2613.3.
                PlaceStep(cCopyEl, dblCalcoClimb * (iiw + 1))
            End If
        Next

        ' rifaccio puntare l'attributo iPosition che ho cambiato forse in automatico
        m_iPosition = iSave

        ' This runs after m_iPosition is restored, so the stored SteelPosition is the user's
        ' choice and not the Center forced for stairs without sides.
        SaveAttributes()

        ' Aggiorna la visualizzazione dei fori sulle superfici
        Dim eshape As Object = Utils.XFormShapeToTreeShape(m_objShapeAssembly)

        'refresh holes
        Dim cPlacement As New Fasteners.Placement()
        ' Holes are refreshed only after every step is placed, so fasteners match the final
        ' layout.
        cPlacement.CreateFastenersHolesOnTShape(eshape, True)

    End Sub

#Region "new query"

    Private Function ExistLastStepModel() As Boolean
        Dim strStepFolder As String = Utils.GetStairsStepsFolder()
        ' A model named StepName + "_Last.ics" in the steps folder, if present, is used for the
        ' top step instead of a copy.
        Dim strPathLastStep As String = strStepFolder & m_strModelStepName & "_Last.ics"
        If File.Exists(strPathLastStep) Then
            Return True
        End If
        Return False
    End Function


#End Region


    ''' <summary>
    ''' Toglie l'assembly che contiene la scala da ICAD
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeleteStairAssembly()
        Try
            Dim cIZEl As ICApiIronCAD.IZElement
            Try
                cIZEl = m_cIZAssStairs
                cIZEl.RemoveEx(False)
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        ' The page is refreshed even when the removal fails, so the view matches the model.
        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Toglie l'elemento di preview della scala da ICAD
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DeletePreviewElement()
        If Not m_cIZPartPreview Is Nothing Then
            Try
                Try
                    m_cIZPartPreview.RemoveEx(False) 'serve a non far scomparire la scala quando viene effettuato un rollback e il suo elemento non esiste più
                Catch ex As Exception
                End Try
                m_cIZPartPreview = Nothing
            Catch ex As Exception
            End Try
        End If
        m_objPage.update()
    End Sub

    ''' <summary>
    ''' Salvo gli attributi sul CAD che descrivono la singola scala
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveAttributes()

        'scrivo sull'assembly
        Dim cIZEl As ICApiIronCAD.IZElement = m_cIZAssStairs
        Dim cIZAttrMgr As ICApiIronCAD.IZAttributeMgr
        Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet
        'controllo qua se è un assembly o se è uno standard
        'ricerco se già esiste il gruppo
        Try
            cIZAttrMgr = cIZEl.AttributeMgr
            'controllo se esiste gia
            cIZAttrSet = Nothing
            Try
                'cerco gruppo espressioni IPRO
                cIZAttrSet = cIZAttrMgr.GetAttributeSet("IPROSteelStairs")
                If Not cIZAttrSet Is Nothing Then
                    ' The existing set is removed and recreated so that no values from an earlier
                    ' layout remain.
                    cIZAttrSet = Nothing
                    'cancello se già esiste
                    cIZAttrMgr.RemoveAttributeSet("IPROSteelStairs")
                End If
            Catch ex As Exception
            End Try

            'aggiungi l'attributo
            cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs")

            'aggiungo attributi
            If Not cIZAttrSet Is Nothing Then

                'Altezza della scala
                cIZAttrSet.Add("StairsHeight", m_dblStairsHeight, False)
                'Lunghezza della scala
                cIZAttrSet.Add("StairsLength", m_dblStairsLength, False)
                'Larghezza della scala
                cIZAttrSet.Add("StairsWidth", m_dblStairsWidth, False)

                'matrice da usare quando devo ricumperare la matrice di un elemento per capire quando è stato copiato tramite
                'il recupero della matrice precedente ed è il vettore.length che mi da problemi
                Dim v As Object = m_cIZMtrxPart.Data
                Dim strTmp As String = ""

                For iii As Integer = 0 To v.length - 1
                    ' Commas become dots because Val reads only "." as the decimal separator, so
                    ' the matrix reads back the same on comma-decimal locales. Each value ends
                    ' with ";", leaving a trailing separator.
                    strTmp &= v(iii).ToString().Replace(",", ".") & ";"
                Next

                cIZAttrSet.Add("PartMatrix", strTmp, False)
                cIZAttrSet.Add("StepName", m_strModelStepName, False)
                cIZAttrSet.Add("StepDepth", m_dblStepDepth, False)
                cIZAttrSet.Add("StepThickness", m_dblStepThickness, False)
                cIZAttrSet.Add("StepOffsetZ", m_dblStepOffsetZ, False)
                cIZAttrSet.Add("StepOffsetY", m_dblStepOffsetY, False)
                cIZAttrSet.Add("StepOffset", m_dblStepOffsetDist, False)
                cIZAttrSet.Add("StepClimb", m_dblClimbing, False)
                'se non importa specificare il numero esatto di gradini o no
                cIZAttrSet.Add("StepNumByUser", m_bNumStepSetByUser, False)
                'qui salvo il numero di gradini calcolati da IPRO....
                cIZAttrSet.Add("StepNumber", m_iStepNumber, False)
                'Nome del modello dei profili
                cIZAttrSet.Add("SteelLibModelName", m_strModelLateral, False)
                'Numero identificativo della norma di riferimento per il profilo
                cIZAttrSet.Add("SteelIDNorma", m_iIDNorma, False)
                'Nome normativa riferimento per il profilo
                cIZAttrSet.Add("SteelNormName", m_strNormative, False)
                'Misura commerciale del profilo
                cIZAttrSet.Add("SteelMeasure", m_strMeasure, False)
                'Materiale del profilo
                cIZAttrSet.Add("SteelMaterial", m_strMaterial, False)
                'File dati dei profili
                cIZAttrSet.Add("SteelDataFile", m_strFileData, False)
                'File dati dei profili utente
                cIZAttrSet.Add("SteelUserLib", m_strSteelUserLibrary, False)
                cIZAttrSet.Add("SteelPosition", m_iPosition, False)
                'Posizione dei profili rispetto alle lamiere, se non ci sono profili sulla scala è -1
                If m_cIPROSteelLeft Is Nothing And m_cIPROSteelRight Is Nothing And
                    m_cIZLateralDx Is Nothing And m_cIZLateralSx Is Nothing Then
                    ' -1 marks stairs without profiles or lateral plates.
                    cIZAttrSet.Add("SteelPlacement", -1, False)
                Else
                    cIZAttrSet.Add("SteelPlacement", m_iPlacement, False)
                End If
                'Altezza della lamiera
                cIZAttrSet.Add("LateralHeight", m_dblLateralHeight, False)
                'Larghezza della lamiera
                cIZAttrSet.Add("LateralWidth", m_dblLateralWidth, False)
                'Spessore della lamiera
                cIZAttrSet.Add("LateralThickness", m_dblLateralThickness, False)
                'Valore se è la lamiera frontale relativa a C
                cIZAttrSet.Add("FrontLateralModel", m_bFrontLateralModel, False)
                'aggiunto febbraio 2011
                cIZAttrSet.Add("LateralFlangeC", m_dblLateralFlangeC, False)
                'Variabile che indica se ci deve essere il pianerottolo
                cIZAttrSet.Add("LandingPlacement", m_bPlaceLanding, False)
                'Tipo del pianerottolo
                cIZAttrSet.Add("LandingType", m_iLandingType, False)
                'Nome del modello del pianerottolo
                cIZAttrSet.Add("LandingName", m_strModelLanding, False)
                'Profondità del pianerottolo
                cIZAttrSet.Add("LandingDepth", m_dblLandingDepth, False)
                'Spessore del pianerottolo
                cIZAttrSet.Add("LandingThickness", m_dblLandingThickness, False)
                'Larghezza del pianerottolo
                cIZAttrSet.Add("LandingWidth", m_dblLandingWidth, False)
                'Offset del pianerottolo
                cIZAttrSet.Add("LandingOffset", m_dblLandingOffset, False)
                'Posizione dell'offset del pianerottolo
                cIZAttrSet.Add("LandingOffsetPosition", m_iLandingOffsetPos, False)
            End If


        Catch exc As Exception
        End Try

        'assembly lamiera + profili laterali SX
        If Not m_cIPROSteelLeft Is Nothing Then
            ' A named empty set tags each sub-element with its role in the stair: left profile,
            ' right profile, plates, landing steels or landing.
            Try
                cIZEl = m_cIPROSteelLeft.IZElementPart
                cIZAttrMgr = cIZEl.AttributeMgr
                cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs_SteelSX")
                'c'è dentro che profilo è
            Catch ex As Exception

            End Try
        End If
        'assembly lamiera + profili laterali DX
        If Not m_cIPROSteelRight Is Nothing Then
            Try
                cIZEl = m_cIPROSteelRight.IZElementPart
                cIZAttrMgr = cIZEl.AttributeMgr
                cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs_SteelDX")
                'c'è dentro che profilo è
            Catch ex As Exception

            End Try
        End If
        'Elemento Lamiera DX
        If m_cIZLateralDx IsNot Nothing Then
            Try
                cIZAttrMgr = m_cIZLateralDx.AttributeMgr
                cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs_LateralDX")
            Catch ex As Exception

            End Try
        End If
        'Elemento Lamiera SX
        If m_cIZLateralSx IsNot Nothing Then
            Try
                cIZAttrMgr = m_cIZLateralSx.AttributeMgr
                cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs_LateralSX")
            Catch ex As Exception

            End Try
        End If
        ' Each landing steel gets its own tag, and a failure on one does not stop the others.
        If Not m_cLandingSteels Is Nothing Then
            For ii As Integer = 0 To m_cLandingSteels.Length - 1
                Try
                    Dim cTmpSteel As IPROSteels = m_cLandingSteels(ii)
                    cIZEl = cTmpSteel.IZElementPart
                    cIZAttrMgr = cIZEl.AttributeMgr
                    cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs_SteelLanding")
                Catch ex As Exception

                End Try
            Next
        End If
        'Elemento del pianerottolo
        If Not m_cIZLandingElm Is Nothing Then
            Try
                cIZAttrMgr = m_cIZLandingElm.AttributeMgr
                cIZAttrSet = cIZAttrMgr.CreateAttributeSet("IPROSteelStairs_LandingElement")
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Legge gli attributi sul CAD
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetAttributes()
        'scrivo sull'assembly
        Dim cIZEl As ICApiIronCAD.IZElement = m_cIZAssStairs
        Dim cIZAttrMgr As ICApiIronCAD.IZAttributeMgr
        Dim cIZAttrSet As ICApiIronCAD.IZAttributeSet
        'controllo qua se è un assembly o se è uno standard
        'ricerco se già esiste il gruppo
        Try
            ' Any failure here leaves the fields at their current values; none are reset.
            cIZAttrMgr = cIZEl.AttributeMgr
            'controllo se esiste gia
            cIZAttrSet = Nothing
            'cerco gruppo espressioni IPRO
            cIZAttrSet = cIZAttrMgr.GetAttributeSet("IPROSteelStairs")
            If Not cIZAttrSet Is Nothing Then
                'Altezza della scala
                m_dblStairsHeight = GetAttributeValue(cIZAttrSet, "StairsHeight")
                'Lunghezza della scala
                m_dblStairsLength = GetAttributeValue(cIZAttrSet, "StairsLength")
                'Larghezza della scala
                m_dblStairsWidth = GetAttributeValue(cIZAttrSet, "StairsWidth")

                Dim strMat As String = GetAttributeValue(cIZAttrSet, "PartMatrix") 'PartMatrix
                Dim s() As String = strMat.Split(";")
                ' The trailing ";" yields an empty last piece after Split, hence Length - 2. For
                ' example, "1;0;0;" splits into 4 pieces and gives 3 values.
                Dim d(0 To s.Length - 2) As Double
                For ii As Integer = 0 To s.Length - 2
                    d(ii) = Val(s(ii))
                Next
                'matrice da usare quando devo ricumperare la matrice di un elemento
                m_cIZMtrxPart = New ICApiIronCAD.ZMathMatrix()
                ' The matrix is rebuilt from the parsed values, in the order they were saved.
                m_cIZMtrxPart.Data = d
                'Nome del modello della componente Step
                m_strModelStepName = GetAttributeValue(cIZAttrSet, "StepName")
                'Profondità di uno scalino
                m_dblStepDepth = GetAttributeValue(cIZAttrSet, "StepDepth")
                'Spessore di uno scalino
                m_dblStepThickness = GetAttributeValue(cIZAttrSet, "StepThickness")
                'Distanza Verticale dello scalino dalla lamiera
                m_dblStepOffsetZ = GetAttributeValue(cIZAttrSet, "StepOffsetZ")
                'Distanza Normale dello scalino dalla lamiera
                m_dblStepOffsetY = GetAttributeValue(cIZAttrSet, "StepOffsetY")
                'Distanza dello scalino dal bordo esterno
                m_dblStepOffsetDist = GetAttributeValue(cIZAttrSet, "StepOffset")
                'Pedata
                m_dblClimbing = GetAttributeValue(cIZAttrSet, "StepClimb")
                'SE HO DETTO CHE HO LO STEPNUMBER IMPOSTATO A MANO UTENTE, mi devo leggere il proprio valore calcolato
                m_bNumStepSetByUser = GetAttributeValue(cIZAttrSet, "StepNumByUser")
                'Numero di scalini
                m_iStepNumber = GetAttributeValue(cIZAttrSet, "StepNumber")
                'Nome del modello della lamiera laterale
                m_strModelLateral = GetAttributeValue(cIZAttrSet, "SteelLibModelName")
                'Numero identificativo della norma di riferimento per il profilo
                m_iIDNorma = GetAttributeValue(cIZAttrSet, "SteelIDNorma")
                'Nome normativa riferimento per il profilo
                m_strNormative = GetAttributeValue(cIZAttrSet, "SteelNormName")
                'Misura commerciale del profilo
                m_strMeasure = GetAttributeValue(cIZAttrSet, "SteelMeasure")
                'Materiale del profilo
                m_strMaterial = GetAttributeValue(cIZAttrSet, "SteelMaterial")
                'File dati dei profili
                m_strFileData = GetAttributeValue(cIZAttrSet, "SteelDataFile")
                'File dati dei profili utente
                m_strSteelUserLibrary = GetAttributeValue(cIZAttrSet, "SteelUserLib")
                'Posizione dei profili rispetto alle lamiere
                m_iPosition = GetAttributeValue(cIZAttrSet, "SteelPosition")
                'Tipo di piazzamento del singolo profilo
                m_iPlacement = GetAttributeValue(cIZAttrSet, "SteelPlacement")
                'Altezza della lamiera
                m_dblLateralHeight = GetAttributeValue(cIZAttrSet, "LateralHeight")
                'Larghezza della lamiera
                m_dblLateralWidth = GetAttributeValue(cIZAttrSet, "LateralWidth")
                'Spessore della lamiera
                m_dblLateralThickness = GetAttributeValue(cIZAttrSet, "LateralThickness")
                'Parametro per capire se è una lamiera frontale o no
                m_bFrontLateralModel = GetAttributeValue(cIZAttrSet, "FrontLateralModel")
                'Valore se è la lamiera frontale relativa a C
                m_dblLateralFlangeC = GetAttributeValue(cIZAttrSet, "LateralFlangeC")
                'Variabile che indica se ci deve essere il pianerottolo
                m_bPlaceLanding = GetAttributeValue(cIZAttrSet, "LandingPlacement")
                'Tipo del pianerottolo
                m_iLandingType = GetAttributeValue(cIZAttrSet, "LandingType")
                'Nome del modello del pianerottolo
                m_strModelLanding = GetAttributeValue(cIZAttrSet, "LandingName")
                'Profondità del pianerottolo
                m_dblLandingDepth = GetAttributeValue(cIZAttrSet, "LandingDepth")
                'Larghezza del pianerottolo
                m_dblLandingWidth = GetAttributeValue(cIZAttrSet, "LandingWidth")
                'Spessore del pianerottolo
                m_dblLandingThickness = GetAttributeValue(cIZAttrSet, "LandingThickness")
                'Offset del pianerottolo
                m_dblLandingOffset = GetAttributeValue(cIZAttrSet, "LandingOffset")
                'Posizione dell'offset del pianerottolo
                m_iLandingOffsetPos = GetAttributeValue(cIZAttrSet, "LandingOffsetPosition")
            End If
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This returns Nothing when the attribute is missing or the read fails. Under Option Strict
    ''' Off, Nothing becomes 0 for numbers, False for Boolean and Nothing for String, so a set
    ''' lacking an attribute reads back as these defaults.
    ''' </summary>
    Private Function GetAttributeValue(ByVal cIZAttrSet As ICApiIronCAD.IZAttributeSet, ByVal strAttrName As String) As Object
        GetAttributeValue = Nothing
        Try
            Dim cIZAttribute As ICApiIronCAD.IZAttribute = cIZAttrSet(strAttrName)
            If Not cIZAttribute Is Nothing Then
                GetAttributeValue = cIZAttribute.AttributeValue
                Exit Function
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Funzione per estrarre il bounding box dell'elemento
    ''' </summary>
    ''' <param name="cIZElement"></param>
    ''' <param name="dL"></param>
    ''' <param name="dW"></param>
    ''' <param name="dH"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Il bounding box viene calcolato con una classe che calcola il BoundingBox di un qualsiasi ICApiIronCAD.IZElement
    ''' </remarks>
    Private Function GetSteelBoundingBox(ByVal cIZElement As ICApiIronCAD.IZElement, ByRef dL As Double, _
                                          ByRef dW As Double, ByRef dH As Double) As Boolean
        ' Axes map as X to length, Y to width and Z to height.
        Dim cElementBoundingBox As New IPROElementBoundingBox(cIZElement)
        cElementBoundingBox.CalculateBoundingBox(False)
        dH = cElementBoundingBox.DistZ
        dW = cElementBoundingBox.DistY
        dL = cElementBoundingBox.DistX

    End Function

    ''' <summary>
    ''' inizialmente testavo solo su cLandingSteels.length ma in realtà con iCalcoSteps = 0
    ''' il preview non veniva eliminato e bisongava aprire una form di IPRO e premere cancella per eliminarlo....
    ''' MODIFICA: A quanto pare non veniva eliminato perchè il cursore veniva passato in preview, quello sopra la scala
    ''' causando una rimozione dell'oggetto senza valori su di se, nemmeno un oggetto
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveLanding()

        Try
            'Pianerottolo
            'Invece di rimuovere solo l'elemento tolgo anche questo oggetto 
            If Not m_cIZLandingElm Is Nothing Then
                ' If this removal throws, the outer Catch skips the landing steels and the page
                ' update.
                m_cIZLandingElm.RemoveEx(False)
                m_cIZLandingElm = Nothing
            End If
            If Not m_cLandingSteels Is Nothing Then 'Tentativo di correzione del baco
                ' Landing steels are removed from the last one down. One failure does not stop the
                ' rest, and a slot is cleared only when its removal succeeded.
                For ii As Integer = m_cLandingSteels.Length - 1 To 0 Step -1
                    Try
                        Dim m_cIPROSteel As IPROSteels = m_cLandingSteels(ii)
                        Dim cIZElement As ICApiIronCAD.IZElement = m_cIPROSteel.IZElementPart
                        cIZElement.RemoveEx(False)
                        m_cLandingSteels(ii) = Nothing
                    Catch ex As Exception
                    End Try
                Next
                ' Dropping the array makes a later SaveAttributes skip the landing steels.
                m_cLandingSteels = Nothing
            End If
            m_objPage.update()

        Catch ex As Exception
        End Try

    End Sub
End Class
