-- docsdb.fdb, the repository database of the main application: the tables and the columns that
-- the parts read and write. Ids are text of 15 characters: a prefix (CAB, DRW, FDR, FFI, FLE)
-- and a zero-padded number. A drawer has a folderstructure row whose folderheader and
-- folderfooter are its drawerid; folders below it take their parent's footer as header.
CREATE TABLE cabinet (
    cabinetid VARCHAR(15) NOT NULL PRIMARY KEY,
    cabinetname VARCHAR(100)
);

CREATE TABLE drawer (
    drawerid VARCHAR(15) NOT NULL PRIMARY KEY,
    cabinetid VARCHAR(15),
    drawername VARCHAR(100)
);

CREATE TABLE folderstructure (
    folderid VARCHAR(15) NOT NULL PRIMARY KEY,
    folderheader VARCHAR(15),
    foldername VARCHAR(255),
    folderfooter VARCHAR(15),
    folderdeleteflg SMALLINT,
    folderdesc VARCHAR(200)
);

CREATE TABLE container (
    fileid VARCHAR(15) NOT NULL PRIMARY KEY,
    folderid VARCHAR(15),
    filename VARCHAR(255),
    filedesc VARCHAR(200),
    fileextid VARCHAR(15),
    filedeleteflg SMALLINT,
    filestorage BLOB SUB_TYPE 0,
    filedatecreated VARCHAR(30),
    filedatemodify VARCHAR(30),
    filedateaccessed VARCHAR(30),
    filesize BIGINT
);
