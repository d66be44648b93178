namespace TestEngine {
    /// \mainpage TestEngine Documentation
    ///
    internal class NamespaceDoc {
    }
}
