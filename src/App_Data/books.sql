CREATE TABLE books (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BookName TEXT,
    Author TEXT,
    YearPublished TEXT,
    Series TEXT,
    Picture TEXT,
    Description TEXT,
    Stars INTEGER,
    MainCharacters TEXT,
    Pages INTEGER,
    WikipediaPage TEXT
);
CREATE TABLE BookComments (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BookFkId INTEGER REFERENCES books(ID),
    Title TEXT,
    UserComments TEXT
);
CREATE TABLE BookTag (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Tag TEXT
);
CREATE TABLE BookTagJunction (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    BookFkId INTEGER REFERENCES books(ID),
    BookTagFkId INTEGER REFERENCES BookTag(ID)
);
