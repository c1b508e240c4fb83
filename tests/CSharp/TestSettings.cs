// The jobs drive WinForms windows and modal dialogs of one process: the tests run one after another.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
