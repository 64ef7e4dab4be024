' Every test class here drives MainWindow2, and windows share the program's shared state
' (GlobalDimensioner, GlobalProgress, the legend's section names) and the open dialogs that the
' tests answer from timers, so the classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
