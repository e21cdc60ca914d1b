-- The tables that the SqlServer classes read and write, for PostgreSQL. Loading it again changes
-- nothing.
CREATE TABLE IF NOT EXISTS sucursales (
    idsucursal integer PRIMARY KEY,
    nombresucursal varchar(100) NOT NULL,
    estoyaca boolean NOT NULL DEFAULT false
);

CREATE TABLE IF NOT EXISTS parametros (
    idempresa integer NOT NULL,
    idparametro varchar(50) NOT NULL,
    valorparametro varchar(200),
    idsucursal integer NOT NULL,
    PRIMARY KEY (idsucursal, idparametro)
);

CREATE TABLE IF NOT EXISTS usuarios (
    idusuario varchar(50) PRIMARY KEY,
    nombreusuario varchar(100),
    clave varchar(100),
    usuarioescalidad boolean NOT NULL DEFAULT false,
    usuarioesproduccion boolean NOT NULL DEFAULT false
);

CREATE TABLE IF NOT EXISTS listasprecios (
    idlistaprecios integer PRIMARY KEY,
    nombrelistaprecios varchar(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS productos (
    idproducto varchar(50) PRIMARY KEY,
    nombreproducto varchar(200) NOT NULL,
    codigodebarras varchar(50),
    idmarca integer NOT NULL,
    nombremarca varchar(100),
    idrubro integer NOT NULL,
    nombrerubro varchar(100),
    idmoneda integer NOT NULL,
    nombremoneda varchar(50),
    alicuota numeric NOT NULL DEFAULT 0
);

-- The product's other codes, sought by ProductosCamposBusquedas.Identificaciones.
CREATE TABLE IF NOT EXISTS productosidentificaciones (
    idproducto varchar(50) NOT NULL,
    identificacion varchar(50) NOT NULL,
    PRIMARY KEY (idproducto, identificacion)
);

CREATE TABLE IF NOT EXISTS precios (
    idlistaprecios integer NOT NULL,
    idproducto varchar(50) NOT NULL,
    precio numeric NOT NULL,
    fechaactualizacion timestamp,
    PRIMARY KEY (idlistaprecios, idproducto)
);

-- The products that each branch stocks, with the stock.
CREATE TABLE IF NOT EXISTS productossucursales (
    idproducto varchar(50) NOT NULL,
    idsucursal integer NOT NULL,
    stock numeric NOT NULL DEFAULT 0,
    PRIMARY KEY (idproducto, idsucursal)
);

CREATE TABLE IF NOT EXISTS ajustesstock (
    idajustestock serial PRIMARY KEY,
    idejecucion uuid NOT NULL,
    idsucursal integer NOT NULL,
    idproducto varchar(50) NOT NULL,
    cantidad numeric NOT NULL,
    usuario varchar(50),
    estado varchar(20) NOT NULL
);
