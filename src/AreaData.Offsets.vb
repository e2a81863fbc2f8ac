Imports Romulus.Nes

Partial Public Class AreaData
    ''' <summary>
    ''' CPU addresses of the per-area tables, in each area's screen-data bank mapped at $8000.
    ''' </summary>
    Shared Sub New()
        pRespawnLocation = New pCpu(&H8400)
        pRespawnY = New pCpu(&H8401)
        pWarpCaves = New pCpu(&H8402)
        pMonsterQty = New pCpu(&H8406)
        pCaveItems = New pCpu(&H8410)
        pCavePrices = New pCpu(&H8450)
    End Sub

    ''' <summary>
    ''' Maps the table addresses through this area's screen-data bank: area 0's respawn location
    ''' lies at file offset $1C410 and area 1's at $20410.
    ''' </summary>
    Private Sub LoadOffsets()
        _pRespawnLocation = _ScreenDataBank.GetHRomPointer(pRespawnLocation)
        _pRespawnY = _ScreenDataBank.GetHRomPointer(pRespawnY)
        _pWarpCaves = _ScreenDataBank.GetHRomPointer(pWarpCaves)
        _pMonsterQty = _ScreenDataBank.GetHRomPointer(pMonsterQty)
        _pCaveItems = _ScreenDataBank.GetHRomPointer(pCaveItems)
        _pCavePrices = _ScreenDataBank.GetHRomPointer(pCavePrices)
    End Sub
End Class
