' Holds the weld-connection settings of a thermowell design. It combines them with a shank style,
' a flange size and a flange rating to return fixed dimensions and display text. The dimension
' methods read the stored connection rating, and the instance nozzle-height method also reads the
' stored connection type, so ConnectionType and ConnectionRating must be set before these methods
' are called. GetMyThreadRootDiameter chains two lookups: the thread size picked by
' GetMyThreadSize becomes the key into the ThreadRootDiameters table. GetMyTipDiameter reuses
' GetMyRootDiameter for straight shanks. A combination that no table lists falls through to a
' return of 0, so a 0 result means there is no listed value.
Imports LANDAVEL.Apps.Common.Core.Engineering.Processes
Imports LANDAVEL.Apps.Common.Core.Engineering.Utilities

Namespace Core.Engineering.Thermowells

  ''' <summary>
  ''' A new instance starts with ConnectionRating = Other and ConnectionType = ButtWeld, because
  ''' both are the zero members of their enums. Every rating-dependent lookup therefore returns 0
  ''' until ConnectionRating is set to _3000 or _6000.
  ''' </summary>
  Public Class SwiftWellProperties

    ''' <summary>
    ''' Stored only. None of the lookups in this class read it, so they return the same fixed
    ''' numbers whichever standard is selected.
    ''' </summary>
    Public Property DisplayUnitStandard As EngineeringUtil.UnitStandards

    ''' <summary>
    ''' Each instance gets its own new Pipe, so the property is not Nothing on a freshly built
    ''' object unless a caller assigns Nothing to it.
    ''' </summary>
    Public Property ProcessPipe As New Pipe

    Public Property IncludeNozzle As Boolean

    ''' <summary>
    ''' Set independently of GetMinimumNozzleHeight. The class keeps no link between the stored
    ''' height and the minimum that method returns.
    ''' </summary>
    Public Property NozzleHeight As Double

    Public Property IncludeConnection As Boolean

    ''' <summary>
    ''' Read through its backing field by the instance GetMinimumNozzleHeight. It defaults to
    ''' ButtWeld, the first member of ConnectionTypes.
    ''' </summary>
    Public Property ConnectionType As ConnectionTypes

    ''' <summary>
    ''' Passes the enum member name, "ButtWeld" or "SocketWeld", to TextUtil.GetParsedOnTitleCase
    ''' and returns that result unchanged. Renaming an enum member therefore also changes the text
    ''' shown.
    ''' </summary>
    Shared Function GetConnectionTypeString(connectionType As SwiftWellProperties.ConnectionTypes) As String
      Return Shenker.Library.Utilities.TextUtil.GetParsedOnTitleCase(connectionType.ToString)
    End Function

    ''' <summary>
    ''' Its backing field _connectionRating is the innermost key of the GetMy... lookup tables.
    ''' _3000 and _6000 select values, while Other matches no entry and gives 0.
    ''' </summary>
    Public Property ConnectionRating As ConnectionRatings

    ''' <summary>
    ''' Builds a new dictionary on every read, so each caller gets its own copy and one read costs
    ''' one allocation. Keys are thread sizes and values are root diameters. Lookups use exact
    ''' Double equality, so the keys must be the same literals that GetMyThreadSize returns.
    ''' </summary>
    Shared ReadOnly Property ThreadRootDiameters As Dictionary(Of Double, Double)
      Get
        Dim result As New Dictionary(Of Double, Double)
        ' Each key here is one of the sizes GetMyThreadSize can return. For example, a thread size
        ' of 1.1875 (Step, flange 1.5, _3000) maps to 1.0866.
        result.Add(0.5, 0.4392)
        result.Add(0.625, 0.5575)
        result.Add(1, 0.899)
        result.Add(1.1875, 1.0866)
        result.Add(1.3125, 1.2116)
        result.Add(1.625, 1.524)
        result.Add(2.5, 2.3989)
        Return result
      End Get
    End Property

    ''' <summary>
    ''' Turns a connection type and rating into display text. The Other rating skips both branches
    ''' and goes straight to the final return.
    ''' </summary>
    Shared Function GetConnectionRatingString(connectionType As SwiftWellProperties.ConnectionTypes, rating As ConnectionRatings) As String
      If rating <> ConnectionRatings.Other Then
        Select Case connectionType
          ' Butt-weld ratings are shown as pipe schedules: _3000 gives "Schedule 80 (XS)" and
          ' _6000 gives "Schedule 160". Any other value leaves the inner Select without returning
          ' and reaches the final return.
          Case SwiftWellProperties.ConnectionTypes.ButtWeld
            Select Case rating
              Case ConnectionRatings._3000
                Return "Schedule 80 (XS)"
              Case ConnectionRatings._6000
                Return "Schedule 160"
            End Select
          Case SwiftWellProperties.ConnectionTypes.SocketWeld
            ' Socket-weld ratings are shown in pounds. The enum name, such as "_3000", is passed
            ' with the "_" separator to TextUtil.RightFrom, and " lb." is appended to whatever
            ' that returns.
            Return Shenker.Library.Utilities.TextUtil.RightFrom(rating.ToString, "_") + " lb."

        End Select
      End If

      ' Reached for Other and for any rating value not matched above. Either way it returns the
      ' enum name "Other".
      Return ConnectionRatings.Other.ToString
    End Function

    Shared Function GetRatingCatalogSymbol(rating As ConnectionRatings) As String
      Dim result As String = String.Empty
      Return result
    End Function

    ''' <summary>
    ''' Picks a thread size from the shank style, the flange size and the stored rating. Flange
    ''' sizes are compared by exact Double equality, so only 1, 1.5, 2 and 3 can match. Any other
    ''' size, an unlisted style or the Other rating falls through to 0. Example: Straight, flange 1,
    ''' _6000 gives 0.5. Step or Tapered with the same inputs give 0, because their size-1 branches
    ''' list only _3000.
    ''' </summary>
    Function GetMyThreadSize(shankStyle As ThermowellDesignConfiguration.ShankStyleTypes, flangeSizeValue As Double) As Double

      Select Case shankStyle

        Case ThermowellDesignConfiguration.ShankStyleTypes._Step
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.625
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.1875
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.625
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.3125
                Case Else

              End Select
            ' Only _3000 is listed at size 3, so a 3 flange with a _6000 rating returns 0 here.
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.5
                Case Else

              End Select
            Case Else
          End Select

        ' Straight differs from Step only at size 1, where it also lists _6000. Sizes 1.5, 2 and 3
        ' return the same values as Step.
        Case ThermowellDesignConfiguration.ShankStyleTypes.Straight
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.625
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.5
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.1875
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.625
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.3125
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.5
                Case Else

              End Select
            Case Else
          End Select

        ' Tapered returns the same thread size as Step for every listed case.
        Case ThermowellDesignConfiguration.ShankStyleTypes.Tapered
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.625
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.1875
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.625
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.3125
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.5
                Case Else

              End Select
            Case Else
          End Select


      End Select

      ' Reached by any unlisted combination. GetMyThreadRootDiameter treats this 0 as "no thread
      ' size" and skips its dictionary lookup.
      Return 0

    End Function

    ''' <summary>
    ''' Uses the same key structure and the same fall-through to 0 as GetMyThreadSize. Its listed
    ''' combinations match that method one for one, so a valid thread size always has a root
    ''' diameter here as well. Example: Step, flange 2, _6000 gives 1.125.
    ''' </summary>
    Function GetMyRootDiameter(shankStyle As ThermowellDesignConfiguration.ShankStyleTypes, flangeSizeValue As Double) As Double

      Select Case shankStyle

        Case ThermowellDesignConfiguration.ShankStyleTypes._Step
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.5
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.8125
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.4375
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.125
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.3125
                Case Else

              End Select
            Case Else
          End Select

        ' Straight again adds a _6000 entry at size 1 (0.375). Its other sizes repeat the Step
        ' values.
        Case ThermowellDesignConfiguration.ShankStyleTypes.Straight
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.5
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.375
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.8125
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.4375
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.125
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.3125
                Case Else

              End Select
            Case Else
          End Select

        ' Tapered repeats the Step root diameters exactly.
        Case ThermowellDesignConfiguration.ShankStyleTypes.Tapered
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.5
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.8125
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.4375
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.125
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.3125
                Case Else

              End Select
            Case Else
          End Select


      End Select

      ' Fall-through for unlisted inputs. GetMyTipDiameter passes this 0 straight on for straight
      ' shanks.
      Return 0

    End Function

    ''' <summary>
    ''' Step shanks get a fixed tip, straight shanks reuse the root diameter, and only tapered
    ''' shanks have their own table keyed by flange size and stored rating.
    ''' </summary>
    Function GetMyTipDiameter(shankStyle As ThermowellDesignConfiguration.ShankStyleTypes, flangeSizeValue As Double) As Double

      Select Case shankStyle

        Case ThermowellDesignConfiguration.ShankStyleTypes._Step

          ' Returned before any flange-size or rating check. Even an Other rating or an unlisted
          ' flange size gives 0.5 here, unlike in the other lookups.
          Return 0.5

        Case ThermowellDesignConfiguration.ShankStyleTypes.Straight

          ' Delegates with the same arguments, so the tip equals the root diameter. For example,
          ' flange 1.5 with _6000 gives 0.8125, and unlisted inputs give 0.
          Return GetMyRootDiameter(shankStyle, flangeSizeValue)

        ' Each tapered tip value is smaller than the matching root diameter. For example, flange 2
        ' with _3000 gives 0.875, against a root of 1.4375. The listed combinations match the
        ' tapered root table.
        Case ThermowellDesignConfiguration.ShankStyleTypes.Tapered
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.475
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.625
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.625
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.875
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.625
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.875
                Case Else

              End Select
            Case Else
          End Select


      End Select

      ' Reached for tapered inputs with no listed entry, or for a shank style none of the cases
      ' match.
      Return 0

    End Function

    ''' <summary>
    ''' Uses the same keys as GetMyRootDiameter. Each value sits above the matching root diameter:
    ''' Step, flange 1.5, _3000 gives 1.0554 against a root of 1, and _6000 gives 0.8678 against
    ''' 0.8125.
    ''' </summary>
    Function GetMyMaxRootDiameter(shankStyle As ThermowellDesignConfiguration.ShankStyleTypes, flangeSizeValue As Double) As Double

      Select Case shankStyle

        Case ThermowellDesignConfiguration.ShankStyleTypes._Step
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.52625
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.0554
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.8678
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.4928
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.1804
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.3677
                Case Else

              End Select
            Case Else
          End Select

        ' As in its root-diameter table, Straight is the only style with a _6000 entry at size 1
        ' (0.408).
        Case ThermowellDesignConfiguration.ShankStyleTypes.Straight
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.5263
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.408
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.0554
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.8678
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.4928
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.1804
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.3677
                Case Else

              End Select
            Case Else
          End Select

        ' Tapered lists the same combinations as Step, with the Straight values at each of them.
        Case ThermowellDesignConfiguration.ShankStyleTypes.Tapered
          Select Case flangeSizeValue
            Case 1
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 0.5263
                Case Else

              End Select
            Case 1.5
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.0554
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 0.8678
                Case Else

              End Select

            Case 2
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 1.4928
                Case SwiftWellProperties.ConnectionRatings._6000
                  Return 1.1804
                Case Else

              End Select
            Case 3
              Select Case _connectionRating
                Case SwiftWellProperties.ConnectionRatings._3000
                  Return 2.3677
                Case Else

              End Select
            Case Else
          End Select


      End Select

      ' Fall-through for unlisted combinations, matching the other lookups.
      Return 0

    End Function

    ''' <summary>
    ''' Two-stage lookup: the thread size from GetMyThreadSize becomes the key into
    ''' ThreadRootDiameters. Example: Straight, flange 2, _6000 gives a thread size of 1.3125, which
    ''' maps to 1.2116.
    ''' </summary>
    Public Function GetMyThreadRootDiameter(shankStyle As ThermowellDesignConfiguration.ShankStyleTypes, flangeSizeValue As Double) As Double

      Dim threadSize As Double = GetMyThreadSize(shankStyle, flangeSizeValue)

      ' Skips the dictionary when GetMyThreadSize found nothing. 0 is not a key in the table
      ' anyway, so the check also avoids building the table for no result.
      If threadSize > 0 Then
        ' With evaluates the shared property once, so ContainsKey and Item work on the same
        ' freshly built dictionary rather than building two.
        With ThreadRootDiameters
          ' ContainsKey guards Item, which would throw KeyNotFoundException for a size that has no
          ' table entry.
          If .ContainsKey(threadSize) Then Return .Item(threadSize)
        End With
      End If

      ' Returned when there is no thread size or the size has no entry in ThreadRootDiameters.
      Return 0

    End Function

    ''' <summary>
    ''' Supplies the stored connection type and rating to the shared table below, so only the flange
    ''' size and flange rating vary from call to call.
    ''' </summary>
    Function GetMinimumNozzleHeight(flangeSizeValue As Double, flangeRating As FlangeProperties.FlangeRating) As Double

      Return GetMinimumNozzleHeight(_connectionType, _connectionRating, flangeSizeValue, flangeRating)

    End Function

    ''' <summary>
    ''' Four-level lookup by connection type, connection rating, flange size and flange rating.
    ''' Example: ButtWeld, _3000, flange 2, FlangeRating._300 returns 4.31, and the same inputs with
    ''' SocketWeld return 4.37. In every listed case, flange ratings _400 and _600 share one height.
    ''' Any unlisted combination, including the Other connection rating, returns 0.
    ''' </summary>
    Shared Function GetMinimumNozzleHeight(connectionType As ConnectionTypes, connectionRating As ConnectionRatings, flangeSizeValue As Double, flangeRating As FlangeProperties.FlangeRating) As Double

      Select Case connectionType

        ' Within each butt-weld size, the heights never fall as the flange rating rises. _6000
        ' heights sit above the _3000 heights for the same size and flange rating; for example,
        ' size 1 at class 150 gives 3.74 against 3.3.
        Case SwiftWellProperties.ConnectionTypes.ButtWeld
          Select Case connectionRating
            Case ConnectionRatings._3000
              ' Flange size is matched by exact Double equality, so only 1, 1.5, 2 and 3 select a
              ' row.
              Select Case flangeSizeValue
                Case 1
                  ' For sizes 1, 1.5 and 2, ratings _900 and _1500 also share a height. At size 3
                  ' they differ, for example 6.06 against 6.68.
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 3.3
                    Case FlangeProperties.FlangeRating._300
                      Return 3.56
                    Case FlangeProperties.FlangeRating._400
                      Return 3.81
                    Case FlangeProperties.FlangeRating._600
                      Return 3.81
                    Case FlangeProperties.FlangeRating._900
                      Return 4.25
                    Case FlangeProperties.FlangeRating._1500
                      Return 4.25
                    Case FlangeProperties.FlangeRating._2500
                      Return 4.87
                    Case Else
                  End Select
                Case 1.5
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 3.81
                    Case FlangeProperties.FlangeRating._300
                      Return 4.06
                    Case FlangeProperties.FlangeRating._400
                      Return 4.37
                    Case FlangeProperties.FlangeRating._600
                      Return 4.37
                    Case FlangeProperties.FlangeRating._900
                      Return 4.87
                    Case FlangeProperties.FlangeRating._1500
                      Return 4.87
                    Case FlangeProperties.FlangeRating._2500
                      Return 6
                    Case Else
                  End Select

                Case 2
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.06
                    Case FlangeProperties.FlangeRating._300
                      Return 4.31
                    Case FlangeProperties.FlangeRating._400
                      Return 4.69
                    Case FlangeProperties.FlangeRating._600
                      Return 4.69
                    Case FlangeProperties.FlangeRating._900
                      Return 5.81
                    Case FlangeProperties.FlangeRating._1500
                      Return 5.81
                    Case FlangeProperties.FlangeRating._2500
                      Return 6.81
                    Case Else
                  End Select
                Case 3
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.56
                    Case FlangeProperties.FlangeRating._300
                      Return 4.93
                    Case FlangeProperties.FlangeRating._400
                      Return 5.31
                    Case FlangeProperties.FlangeRating._600
                      Return 5.31
                    Case FlangeProperties.FlangeRating._900
                      Return 6.06
                    Case FlangeProperties.FlangeRating._1500
                      Return 6.68
                    Case FlangeProperties.FlangeRating._2500
                      Return 8.68
                  End Select
                Case Else
              End Select
            Case ConnectionRatings._6000
              Select Case flangeSizeValue
                Case 1
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 3.74
                    Case FlangeProperties.FlangeRating._300
                      Return 4
                    Case FlangeProperties.FlangeRating._400
                      Return 4.25
                    Case FlangeProperties.FlangeRating._600
                      Return 4.25
                    Case FlangeProperties.FlangeRating._900
                      Return 4.69
                    Case FlangeProperties.FlangeRating._1500
                      Return 4.69
                    Case FlangeProperties.FlangeRating._2500
                      Return 5.31
                    Case Else
                  End Select
                Case 1.5
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.5
                    Case FlangeProperties.FlangeRating._300
                      Return 4.75
                    Case FlangeProperties.FlangeRating._400
                      Return 5.06
                    Case FlangeProperties.FlangeRating._600
                      Return 5.06
                    Case FlangeProperties.FlangeRating._900
                      Return 5.56
                    Case FlangeProperties.FlangeRating._1500
                      Return 5.56
                    Case FlangeProperties.FlangeRating._2500
                      Return 6.69
                    Case Else
                  End Select

                Case 2
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.74
                    Case FlangeProperties.FlangeRating._300
                      Return 4.99
                    Case FlangeProperties.FlangeRating._400
                      Return 5.37
                    Case FlangeProperties.FlangeRating._600
                      Return 5.37
                    Case FlangeProperties.FlangeRating._900
                      Return 6.49
                    Case FlangeProperties.FlangeRating._1500
                      Return 6.49
                    Case FlangeProperties.FlangeRating._2500
                      Return 7.49
                    Case Else
                  End Select
                Case 3
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 5.69
                    Case FlangeProperties.FlangeRating._300
                      Return 6.06
                    Case FlangeProperties.FlangeRating._400
                      Return 6.44
                    Case FlangeProperties.FlangeRating._600
                      Return 6.44
                    Case FlangeProperties.FlangeRating._900
                      Return 7.19
                    Case FlangeProperties.FlangeRating._1500
                      Return 7.81
                    Case FlangeProperties.FlangeRating._2500
                      Return 9.81
                  End Select
                Case Else
              End Select
            Case Else
          End Select

        ' Socket-weld rows follow the same layout as the butt-weld rows and fall through to 0 in
        ' the same way.
        Case SwiftWellProperties.ConnectionTypes.SocketWeld
          Select Case connectionRating
            Case ConnectionRatings._3000
              Select Case flangeSizeValue
                Case 1
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 3.62
                    Case FlangeProperties.FlangeRating._300
                      Return 3.88
                    Case FlangeProperties.FlangeRating._400
                      Return 4.13
                    Case FlangeProperties.FlangeRating._600
                      Return 4.13
                    Case FlangeProperties.FlangeRating._900
                      Return 4.57
                    Case FlangeProperties.FlangeRating._1500
                      Return 4.57
                    Case FlangeProperties.FlangeRating._2500
                      Return 5.19
                    Case Else
                  End Select
                Case 1.5
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 3.94
                    Case FlangeProperties.FlangeRating._300
                      Return 4.19
                    Case FlangeProperties.FlangeRating._400
                      Return 4.5
                    Case FlangeProperties.FlangeRating._600
                      Return 4.5
                    Case FlangeProperties.FlangeRating._900
                      Return 5
                    Case FlangeProperties.FlangeRating._1500
                      Return 5
                    Case FlangeProperties.FlangeRating._2500
                      Return 6.13
                    Case Else
                  End Select

                Case 2
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.12
                    Case FlangeProperties.FlangeRating._300
                      Return 4.37
                    Case FlangeProperties.FlangeRating._400
                      Return 4.75
                    Case FlangeProperties.FlangeRating._600
                      Return 4.75
                    Case FlangeProperties.FlangeRating._900
                      Return 5.87
                    Case FlangeProperties.FlangeRating._1500
                      Return 5.87
                    Case FlangeProperties.FlangeRating._2500
                      Return 6.87
                    Case Else
                  End Select
                Case 3
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.62
                    Case FlangeProperties.FlangeRating._300
                      Return 4.99
                    Case FlangeProperties.FlangeRating._400
                      Return 5.37
                    Case FlangeProperties.FlangeRating._600
                      Return 5.37
                    Case FlangeProperties.FlangeRating._900
                      Return 6.12
                    Case FlangeProperties.FlangeRating._1500
                      Return 6.74
                    Case FlangeProperties.FlangeRating._2500
                      Return 8.74
                  End Select
                Case Else
              End Select
            Case ConnectionRatings._6000
              Select Case flangeSizeValue
                Case 1
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 3.87
                    Case FlangeProperties.FlangeRating._300
                      Return 4.13
                    Case FlangeProperties.FlangeRating._400
                      Return 4.38
                    Case FlangeProperties.FlangeRating._600
                      Return 4.38
                    Case FlangeProperties.FlangeRating._900
                      Return 4.82
                    Case FlangeProperties.FlangeRating._1500
                      Return 4.82
                    Case FlangeProperties.FlangeRating._2500
                      Return 5.44
                    Case Else
                  End Select
                Case 1.5
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.25
                    Case FlangeProperties.FlangeRating._300
                      Return 4.5
                    Case FlangeProperties.FlangeRating._400
                      Return 4.81
                    Case FlangeProperties.FlangeRating._600
                      Return 4.81
                    Case FlangeProperties.FlangeRating._900
                      Return 5.31
                    Case FlangeProperties.FlangeRating._1500
                      Return 5.31
                    Case FlangeProperties.FlangeRating._2500
                      Return 6.44
                    Case Else
                  End Select

                Case 2
                  Select Case flangeRating
                    Case FlangeProperties.FlangeRating._150
                      Return 4.62
                    Case FlangeProperties.FlangeRating._300
                      Return 4.87
                    Case FlangeProperties.FlangeRating._400
                      Return 5.25
                    Case FlangeProperties.FlangeRating._600
                      Return 5.25
                    Case FlangeProperties.FlangeRating._900
                      Return 6.37
                    Case FlangeProperties.FlangeRating._1500
                      Return 6.37
                    Case FlangeProperties.FlangeRating._2500
                      Return 7.37
                    Case Else
                  End Select
                Case 3
                Case Else
              End Select
            Case Else
          End Select

      End Select

      ' Reached by every combination not listed above, so callers get 0 rather than an exception.
      Return 0

    End Function

    ''' <summary>
    ''' ButtWeld is member 0, so it is the ConnectionType of a new instance until one is assigned.
    ''' </summary>
    Public Enum ConnectionTypes
      ButtWeld
      SocketWeld
    End Enum

    ''' <summary>
    ''' The numeric names begin with an underscore because a Visual Basic identifier cannot start
    ''' with a digit. Other is member 0, so it is the default rating, and the lookups treat it as
    ''' having no value.
    ''' </summary>
    Public Enum ConnectionRatings
      [Other]
      _3000
      _6000
    End Enum

  End Class

End Namespace
