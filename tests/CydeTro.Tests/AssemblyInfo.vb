' The application object, the command manager and the drawing control's current database are
' process-wide, so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
