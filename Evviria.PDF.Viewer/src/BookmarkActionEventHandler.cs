/// <summary>
/// Handles a bookmark node's action (its title clicked, or Enter on it).
/// </summary>
internal delegate void BookmarkActionEventHandler(object sender, BookmarkActionEventArgs e);
