Public Interface IMergedCellEvaluator



End Interface
