Partial Public Class TriviaGameAppUserControl
    Inherits System.Windows.Controls.UserControl


End Class
