Public Interface IGroupByEvaluator



End Interface
