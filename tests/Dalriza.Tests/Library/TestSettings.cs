// Windows Forms under Mono is not safe to drive from several threads at once: the library's tests make controls,
// so the test classes of this assembly run one after another.
[assembly: Xunit.CollectionBehavior(DisableTestParallelization = true)]
