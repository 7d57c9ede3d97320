' Holds a fixed mix of objects for each of nine levels. GetLevelInfo picks one mix by number and
' fills a Level with its counts. From level 1 to 9 no count ever drops from one level to the next.
' AA rises from 0 to 4, How from 1 to 4 and Bunker from 1 to 3.
Imports Microsoft.Xna.Framework.Graphics

Module Levels
    ''' <summary>
    ''' Counts of anti-aircraft guns, howitzers and bunkers placed in one level.
    ''' </summary>
    Public Structure Level
        ''' <summary>
        ''' Repeats the level number that was asked for.
        ''' </summary>
        Dim Number As Integer
        Dim AA As Integer
        Dim How As Integer
        Dim Bunker As Integer

    End Structure

    ''' <summary>
    ''' Numbers outside 1 to 9 match no Case, so the Structure comes back with every field 0, Number
    ''' included. That describes a level with nothing placed in it.
    ''' </summary>
    Function GetLevelInfo(ByVal Number As Integer) As Level
        Dim Info As Level

        Select Case Number
            Case 1
                Info.Number = 1
                Info.AA = 0
                Info.Bunker = 1
                Info.How = 1
            Case 2
                Info.Number = 2
                Info.AA = 1
                Info.Bunker = 1
                Info.How = 1
            Case 3
                Info.Number = 3
                Info.AA = 1
                Info.Bunker = 1
                Info.How = 2

            Case 4
                Info.Number = 4
                Info.AA = 1
                Info.Bunker = 2
                Info.How = 3

            Case 5
                Info.Number = 5
                Info.AA = 2
                Info.Bunker = 2
                Info.How = 3

            Case 6
                Info.Number = 6
                Info.AA = 3
                Info.Bunker = 2
                Info.How = 3

            Case 7
                Info.Number = 7
                Info.AA = 3
                Info.Bunker = 3
                Info.How = 3

            Case 8
                Info.Number = 8
                Info.AA = 3
                Info.Bunker = 3
                Info.How = 4

            Case 9
                Info.Number = 9
                Info.AA = 4
                Info.Bunker = 3
                Info.How = 4

        End Select

        Return Info
    End Function
End Module
