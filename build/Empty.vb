' Placeholder source: lets a part whose files are all still left out build as an empty assembly.
