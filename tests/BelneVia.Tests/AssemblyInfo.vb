' The command manager and the keyboard hook are process-wide, so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
