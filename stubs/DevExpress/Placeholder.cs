// Stand-in for the DevExpress framework: namespaces that the program imports.
namespace DevExpress.Persistent.Base { }
