''' <summary>Chart kind chooser of the blood-pressure and temperature screens: 0 day, 1 time, 2 week.</summary>
Public Class BPChartGroupComboBox
    Inherits ChartGroupComboBox
End Class
