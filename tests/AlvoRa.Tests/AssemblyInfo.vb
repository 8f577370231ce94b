' The main window and its session are one per process (m_App, m_FrmMain), so the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
