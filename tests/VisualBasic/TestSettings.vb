' The jobs drive WinForms windows and modal dialogs of one process: the tests run one after another.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
