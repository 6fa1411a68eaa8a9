-- Named web addresses the program calls (for example UrlRequestAutoriza).
CREATE TABLE tbl_links (
  Nombre VARCHAR(60) NOT NULL,
  Link VARCHAR(300) NOT NULL DEFAULT '',
  PRIMARY KEY (Nombre, Link)
) ENGINE=InnoDB DEFAULT CHARSET=utf8mb4;
