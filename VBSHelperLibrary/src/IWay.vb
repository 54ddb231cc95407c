'''<summary> Ein Wegabschnitt einer WayList: NormalWay oder DecideWay </summary>
Public Interface IWay
End Interface
