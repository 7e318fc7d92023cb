Imports Xunit

Public Class LLATests

    <Fact>
    Public Sub LLA_MPM_CablePort1_SitsAtTheFixtureTip()
        ' X = A/2 = 0.719582 / 2; Z = 2H/3 - MP_H2 = 2 * 0.06858 / 3 - 0.113284.
        AssertAt(Place("LLA_MPM"), "CablePort1", 0.359791, 0, -0.067564)
        ' A = 0.9 and the origin at (1, 2, 3): X = 1 + 0.45, Z = 3 - 0.067564.
        AssertAt(Place("LLA_MPM", New Dictionary(Of String, Double) From {{"DimMLLA_A", 0.9}}, 1, 2, 3),
                 "CablePort1", 1.45, 2, 2.932436)
    End Sub

End Class
