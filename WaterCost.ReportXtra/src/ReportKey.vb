Imports WaterCost.Report
Imports WaterCost.Win
Imports WaterCost.Module
Imports AxCELL50Lib
